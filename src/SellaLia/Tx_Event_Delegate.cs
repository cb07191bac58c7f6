/*
 * Callback receiving the message involved in a transmit event.
 */
namespace SellaLia
{
    public delegate void Tx_Event_Delegate(ISV_Message Message);
}
