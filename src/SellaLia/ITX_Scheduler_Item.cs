/*
 * Contract for an item run by a transmit scheduler: it holds an action, a name, status flags and
 * the message to send, raises Rx and Finished events, and is driven through Run and the receive
 * callbacks. The Finished event and Finished_Reason redeclare members of ISI_Finished, and
 * Finished_Reason gains a setter here.
 */
using System.Runtime.InteropServices;

namespace SellaLia
{
    public interface ITX_Scheduler_Item : ISI_Finished
    {
        Item_action_enum Action { get; set; }
        string Name { get; set; }

        bool Ignore { [return: MarshalAs(UnmanagedType.U1)] get; [param: MarshalAs(UnmanagedType.U1)] set; }

        bool Remove { [return: MarshalAs(UnmanagedType.U1)] get; [param: MarshalAs(UnmanagedType.U1)] set; }

        bool Is_Scheduled { [return: MarshalAs(UnmanagedType.U1)] get; [param: MarshalAs(UnmanagedType.U1)] set; }

        bool Rx_Timed_Out { [return: MarshalAs(UnmanagedType.U1)] get; [param: MarshalAs(UnmanagedType.U1)] set; }

        bool Rx_Right_Resp { [return: MarshalAs(UnmanagedType.U1)] get; [param: MarshalAs(UnmanagedType.U1)] set; }

        ISV_Message TX_message { get; }
        /// <summary>
        /// Hides the get-only ISI_Finished.Finished_Reason and adds a setter; one class property
        /// can satisfy both, but callers typed as ISI_Finished see only the getter.
        /// </summary>
        Finished_Reason_Enum Finished_Reason { get; set; }
        event Rx_delegate Rx;
        event SI_Finished_Delegate Finished;
        /// <summary>
        /// Public way to raise Finished from outside, since an event can only be invoked inside its
        /// declaring type.
        /// </summary>
        void raiseFinished();
        void Rx_Event(ISV_Message Rx_Message, [MarshalAs(UnmanagedType.U1)]bool Addressed_To_Us);
        void Rx_Expected_Event(ISV_Message Rx_Message);
        void Rx_Expected_Event_Timeout(ISV_Message LastSentMessage);
        void Rx_Wrong_Response();
        ISV_Message Run();

    }
}
