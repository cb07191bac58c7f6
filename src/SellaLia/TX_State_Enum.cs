/*
 * Five transmit state-machine states, numbered 0 to 4 in declaration order.
 */
namespace SellaLia
{
    public enum TX_State_Enum
    {
        Manage_List,
        TX,
        Check,
        Network_Mode,
        Resolve
    }
}
