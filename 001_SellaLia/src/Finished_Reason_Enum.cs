namespace SellaLia
{
    public enum Finished_Reason_Enum : uint
    {
        Completed,
        Timeout,
        COM_Close,
        COM_Error
    };
}
