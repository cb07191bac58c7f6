// Which scheduler the COM thread runs next (COM_485_Class.Body toggles it with ^= TX).
namespace SellaLia
{
    public enum Scheduler_Enum
    {
        RX = 0,
        TX = 1
    };
}
