// The transmit half of the COM thread: sends the scheduled items in turn (round robin, ignored
// items skipped), waits for each exchange to be answered or time out, resends or finishes it.
// A download or upload keeps its turn until it is done, so the items of a load finish in the
// order they were scheduled (LoadValvesClassBase reports when the last one finishes).
using System.Collections.Generic;

namespace SellaLia
{
    public class TX_Scheduler_Class
    {
        public TX_State_Enum TX_State;

        protected COM_Resource COM;
        // the items taking turns, and those scheduled since the list was last managed
        protected List<ITX_Scheduler_Item> item_list = new List<ITX_Scheduler_Item>();
        protected List<ITX_Scheduler_Item> new_items = new List<ITX_Scheduler_Item>();
        protected ITX_Scheduler_Item current_item;
        protected int next_index;

        public TX_Scheduler_Class(COM_Resource _COM)
        {
            set_COM(_COM);
        }

        public void set_COM(COM_Resource _COM)
        {
            COM = _COM;
            TX_State = TX_State_Enum.Manage_List;
        }

        // Called from any thread; the item takes its turn from the next list management on.
        public void Schedule_Item(ITX_Scheduler_Item item)
        {
            lock (new_items)
            {
                if (!item.Is_Scheduled)
                {
                    item.Is_Scheduled = true;
                    new_items.Add(item);
                }
            }
        }

        // Runs the states until one has to wait for the bus; never blocks.
        public unsafe void Body()
        {
            while (true)
            {
                switch (TX_State)
                {
                    case TX_State_Enum.Manage_List:
                        if (!Manage_List())
                            return;
                        TX_State = TX_State_Enum.TX;
                        break;

                    case TX_State_Enum.TX:
                        if (!COM.Is_Our_Turn)
                            return;
                        ISV_Message message = current_item.Run();
                        if (message == null)
                        {
                            // the item finished in Run, without anything to send
                            TX_State = TX_State_Enum.Resolve;
                            return;
                        }
                        if (!COM.Transmit(message))
                            return;
                        TX_State = TX_State_Enum.Check;
                        break;

                    case TX_State_Enum.Check:
                        bool update_completed;
                        ISV_Message sent = COM.TX_Msg_Track.TX_Message;
                        TrackingEnum tracking = COM.TX_Msg_Track.Manage_Tracking(&update_completed);
                        if (tracking == TrackingEnum.StillTracking)
                            return;
                        if (tracking == TrackingEnum.RXTimedOut)
                        {
                            // nobody answered: the turn comes back to us
                            COM.TX_Msg_Track.TX_Message = null;
                            COM.Is_Our_Turn = true;
                            COM.Raise_Expected_Rx_Timeout_Event(sent);
                        }
                        TX_State = TX_State_Enum.Resolve;
                        break;

                    case TX_State_Enum.Resolve:
                        // resend after a timeout; a removed item finishes in Manage_List
                        if (current_item.Rx_Timed_Out)
                        {
                            current_item.Rx_Timed_Out = false;
                            TX_State = TX_State_Enum.TX;
                        }
                        else if (!current_item.Remove && current_item is TX_Sched_Item_Download_to_Datum_Array_Class)
                            TX_State = TX_State_Enum.TX;
                        else
                            TX_State = TX_State_Enum.Manage_List;
                        break;

                    default:
                        TX_State = TX_State_Enum.Manage_List;
                        break;
                }
            }
        }

        // Takes in the new items, finishes the removed ones and picks the next item not ignored.
        protected bool Manage_List()
        {
            lock (new_items)
            {
                item_list.AddRange(new_items);
                new_items.Clear();
            }
            for (int i = item_list.Count - 1; i >= 0; --i)
            {
                if (item_list[i].Remove)
                {
                    ITX_Scheduler_Item item = item_list[i];
                    item_list.RemoveAt(i);
                    if (i < next_index)
                        --next_index;
                    finish(item);
                }
            }
            COM.Scheduled_Item = current_item = null;
            for (int count = 0; count < item_list.Count; ++count)
            {
                ITX_Scheduler_Item item = item_list[next_index++ % item_list.Count];
                if (!item.Ignore)
                {
                    COM.Scheduled_Item = current_item = item;
                    break;
                }
            }
            next_index %= System.Math.Max(item_list.Count, 1);
            return current_item != null;
        }

        // Unscheduled first, so that a Finished handler may schedule the item again.
        protected void finish(ITX_Scheduler_Item item)
        {
            item.Is_Scheduled = false;
            item.raiseFinished();
        }

        // The port is closing: every item finishes with the reason.
        public void COM_disconnect(Finished_Reason_Enum reason)
        {
            lock (new_items)
            {
                item_list.AddRange(new_items);
                new_items.Clear();
            }
            foreach (ITX_Scheduler_Item item in item_list)
            {
                item.Finished_Reason = reason;
                finish(item);
            }
            item_list.Clear();
            COM.Scheduled_Item = current_item = null;
            TX_State = TX_State_Enum.Manage_List;
        }
    }
}
