/*
 * Callback receiving COM bytes as a string when a receive error is reported.
 */
namespace SellaLia
{
    public delegate void Rx_Error_Event_Delegate(string COM_bytes);
}
