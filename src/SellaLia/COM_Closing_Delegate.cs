/*
 * Callback signature that passes a close reason and an error string for a COM port.
 */
namespace SellaLia
{
    public delegate void COM_Closing_Delegate(COM_Close_Reason_Enum Reason, string Error);
}
