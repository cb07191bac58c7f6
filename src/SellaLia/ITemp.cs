using System;

namespace SellaLia
{
    /// <summary>
    /// Raw 16-bit value with Celsius and Fahrenheit readings; only Value is settable.
    /// </summary>
    public interface ITemp
    {
        float Temperature_C { get;  }
        float Temperature_F { get;  }
        UInt16 Value { set; get; }
    }
}
