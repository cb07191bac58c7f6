namespace SellaLia
{
    public enum ConvEnumStrEnum : byte {
        Name        = 0x01,
        Value       = 0x02,
        Parameters  = 0x04
    };
}
