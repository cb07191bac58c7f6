/*
 * Protocol option flags, one bit each, so several can share one byte.
 */
namespace SellaLia
{
    public enum Protocol_Option_Bits_e : byte
    {
        None                = 0x00,
        Immediate_Response  = 0x01,
        Token_Ring          = 0x02,       
        Send_All_Ready      = 0x04,      
        Reserved            = 0x08,
        Single_Step         = 0x10,
        /// <summary>
        /// 0x40 and 0x80 remain unassigned.
        /// </summary>
        RTS_high            = 0x20
    }
}
