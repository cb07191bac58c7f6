using System;

namespace SellaLia
{
    /// <summary>
    /// Read-only raw 16-bit value exposed as Celsius, Fahrenheit and a voltage.
    /// </summary>
    public interface ITempVolt
    {
        float Temperature_C { get; }
        float Temperature_F { get; }
        float Voltage { get; }
        UInt16 Value { get; }
    }
}
