/*
 * Byte values identifying message formats; every value after Unconverted is an explicit hex code,
 * with gaps between them.
 */
namespace SellaLia
{
    public enum Format_ID_e  : byte 
    {
        /// <summary>
        /// Zero, so a default-initialized format reads as Unconverted.
        /// </summary>
        Unconverted                     = 0x00,     
        Process_Packet_Message          = 0x30,    
        Vehicle_Data_Message            = 0x38,           
        Command_Message                 = 0x40,              
        Protocol_Message                = 0x50,      
        Request_Data_Read_Message       = 0x60,               
        Request_Data_Write_Message      = 0x64,                    
        Data_Response_Message           = 0x68,            
        Control_Motor_Test_Message      = 0x80
    };
}
