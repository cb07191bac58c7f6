/*
 * Three receive callbacks: one for any message with an addressed-to-us flag, one for an expected
 * response, and one for a timeout carrying the last sent message.
 */
using System.Runtime.InteropServices;

namespace SellaLia
{
    public delegate void Rx_Event_Delegate(ISV_Message Rx_Message, [MarshalAs(UnmanagedType.U1)]bool Addressed_To_Us);
    public delegate void Rx_Expected_Event_Delegate(ISV_Message Rx_Message);
    public delegate void Rx_Expected_Event_Timeout_Delegate(ISV_Message LastSentMessage);

}
