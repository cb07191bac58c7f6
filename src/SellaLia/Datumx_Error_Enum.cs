/*
 * Byte-sized error codes for a datum transfer, with None at 0 meaning no error.
 */
namespace SellaLia
{
    public enum Datumx_Error_Enum : byte
    {
        None = 0
        ,
        No_Transfer
        ,
        Wrong_Values_Received
    }
}
