namespace SellaLia
{
    public enum Break_Reason_Enum : byte {
        None             = 0,
        Shutdown         = 1,
        Suspend          = 2
    };
}
