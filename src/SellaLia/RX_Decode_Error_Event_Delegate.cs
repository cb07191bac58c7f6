/*
 * Callback receiving an unconverted packet when a decode error is reported.
 */
namespace SellaLia
{
    public delegate void RX_Decode_Error_Event_Delegate(SV_Unconverted_Message Unconverted_Packet);
}
