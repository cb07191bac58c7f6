/*
 * Four distinct finish reasons stored as uint, valued 0 to 3 in declaration order.
 */
namespace SellaLia
{
    public enum Finished_Reason_Enum : uint
    {
        Completed,
        Timeout,
        COM_Close,
        COM_Error,
        // the same reasons under the names the callers use
        Success                 = Completed,
        Retries_Exceeded        = Timeout,
        Done_Sending_Messages   = COM_Close,
        /// <summary>
        /// Because these are aliases, switch statements and ToString cannot tell Port_Closed,
        /// Cancelled and Done_Sending_Messages apart, since all three equal COM_Close (2).
        /// </summary>
        Port_Closed             = COM_Close,
        Cancelled               = COM_Close,
        Parent_Disconnected     = COM_Error,
        Disconnected            = COM_Error,
        Rejected                = COM_Error
    };
}
