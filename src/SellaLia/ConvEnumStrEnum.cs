/*
 * Single-bit flags that can be combined; AS_STRING and AS_VALUE alias Name and Value.
 */
namespace SellaLia
{
    public enum ConvEnumStrEnum : byte {
        Name        = 0x01,
        Value       = 0x02,
        Parameters  = 0x04,
        AS_STRING   = Name,
        AS_VALUE    = Value,
        Discription = 0x08,
        Long        = 0x10
    };
}
