/*
 * Three protocol run modes, plus a callback that passes the protocol item that changed.
 */
namespace SellaLia
{
    public enum Protocol_State_Enum
    {
        Disabled,
        Single_Step,
        Continuous
    }
    public delegate void Protocol_Changed_Delegate(TX_Sched_Item_Protocol_Class Protocol);
}
