/*
 * Byte IDs for special data, given as explicit hex codes.
 */
namespace SellaLia
{
    public enum Spec_Data_ID_e  : byte 
    {
          Input_Values                      = 0x10
        , Find_Center                       = 0x40
        , Test_Request                      = 0x41
    };
}
