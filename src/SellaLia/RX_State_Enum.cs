/*
 * Two receive-side state sets: setup versus read, and the stages of assembling one packet.
 */
namespace SellaLia
{
    public enum RX_State_Enum
    {
        Setup,
        Read
    }
    public enum Receiver_State_Enum  {
        TXBLOCK_CHR,
        Length,
        Remaining_Packet,
        Done
    }
}
