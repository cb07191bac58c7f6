/*
 * Callback pairing the sending item with the message it received.
 */
namespace SellaLia
{
    public delegate void Rx_delegate(ISI_Finished SI, ISV_Message Rx_Message);
}
