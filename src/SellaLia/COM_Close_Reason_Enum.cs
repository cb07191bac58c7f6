/*
 * Lists reasons a COM link can close: None is 0 and the others follow from 1 to 6.
 */
namespace SellaLia
{
    public enum COM_Close_Reason_Enum : uint {
        None = 0, 
        Terminated, 
        Set_Parameters, 
        Read_Error, 
        Write_Error,
        Open,
        AccessDenied
    };
}
