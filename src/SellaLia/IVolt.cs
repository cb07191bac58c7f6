using System;

namespace SellaLia
{
    /// <summary>
    /// Read-only raw 16-bit value together with a float voltage reading.
    /// </summary>
    public interface IVolt
    {
        float Voltage { get; }
        UInt16 Value { get; }
    }
}
