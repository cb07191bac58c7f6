namespace SellaLia
{
    public enum Protocol_Option_Bits_e : byte
    {
        Immediate_Response  = 0x01,
        Token_Ring          = 0x02,       
        Send_All_Ready      = 0x04,      
        Reserved            = 0x08       
    }
}
