/*
 * Keeps one message addressed to Destination under a protocol state and lets a replacement be
 * queued for the next exchange. Destination, state and option bits all pass through Change_Dest,
 * which updates the message, sets Action to Start when the state changes to anything but Disabled,
 * and raises Protocol_Update when something changed. An answer swaps in any queued message and
 * turns Single_Step into Disabled; Completed or Timeout disables the item and raises Finished,
 * while other reasons mark it for removal.
 */
using System;

namespace SellaLia
{
    public class TX_Sched_Item_Protocol_Class : TX_Scheduler_Item_Class
    {
        public ID_types_e Sender;
        /// <summary>
        /// Writing Destination directly skips Change_Dest, so Next_ID is not updated and
        /// Protocol_Update is not raised.
        /// </summary>
        public ID_types_e Destination;

        //-------------------------------------------
        //Item support
        //-------------------------------------------

        public Protocol_State_Enum State
        {
            get { return The_State; }
            set
            {
                if (value != The_State)
                {
                    Change_Dest(Destination, value, (byte)the_TX_message.Protocol_Option_bits);
                }
            }
        }

        override public Finished_Reason_Enum Finished_Reason
        {
            set
            {
                // While Ignore is set, as after construction or once Change_Dest disables the
                // item, the reason is dropped and tracking is left as is.
                if (!Ignore)
                {
                    switch (value)
                    {
                        case Finished_Reason_Enum.Completed:
                        case Finished_Reason_Enum.Timeout:
                            if (The_State != Protocol_State_Enum.Disabled)
                            {
                                // Disabling first means Finished handlers already see Disabled and
                                // Ignore set, and a repeated Completed or Timeout is then dropped.
                                State = Protocol_State_Enum.Disabled;
                                The_Finished_Reason = value;
                                raiseFinished();
                            }
                            break;
                        default:
                            // Other reasons only mark the item; the scheduler's Manage_List,
                            // finding Remove set, drops it and raises Finished.
                            Remove = true;
                            break;
                    }
                    if (the_TX_message.Tracking != null)
                        the_TX_message.Tracking.TX_Message = null;              
                }
            }
        }

        public ID_types_e Dest
        {
            get { return Destination; }
            set { Change_Dest(value, The_State, (byte)the_TX_message.Protocol_Option_bits); }
        }

        public byte Protocol_Option
        {
            get { return (byte)the_TX_message.Protocol_Option_bits; }
            set
            {
                Change_Dest(Destination, The_State, value);
            }
        }


        public event Protocol_Changed_Delegate Protocol_Update;

        protected void raise_Protocol_Update(TX_Sched_Item_Protocol_Class value0)
        {
            Protocol_Changed_Delegate temp = Protocol_Update;
            if (temp != null)
            {
                temp(value0);
            }
        }



        protected Protocol_State_Enum The_State;
        /// <summary>
        /// Left set after change_TX_message swaps it in; the ReferenceEquals test there keeps it
        /// from being swapped twice.
        /// </summary>
        protected ISV_Message next_TX_msg;


        //-------------------------------------------
        //Constructor and destructor
        //-------------------------------------------

        //constructor
        public TX_Sched_Item_Protocol_Class(ISV_Message TX_resend_msg, ID_types_e _Dest, Protocol_State_Enum _State)
        {
            // Assigned first, since the Dest and State setters reach Change_Dest, which writes to
            // the_TX_message; Dest precedes State so an Undefined destination forces Disabled.
            the_TX_message = TX_resend_msg;
            next_TX_msg = null;

            Dest = _Dest;
            State = _State;

            Ignore = true;
        }

        //-------------------------------------------
        // scheduler communications interface
        //-------------------------------------------

        public void Change_Dest(ID_types_e _Dest, Protocol_State_Enum _State, byte _Protocol_Option)
        {
            bool changed = false;

            if (Destination != _Dest)
            {
                Destination = _Dest;
                changed = true;
            }

            ID_types_e temp_dest = Destination;
            if (temp_dest != ID_types_e.Undefined)
                the_TX_message.Next_ID = temp_dest;
            else
                _State = Protocol_State_Enum.Disabled;

            if (The_State != _State)
            {
                The_State = _State;
                changed = true;
                // A move between two non-Disabled states, such as Single_Step to Continuous, also
                // sets Action to Start.
                if (_State != Protocol_State_Enum.Disabled)                
                    Action = Item_action_enum.Start;
                else
                {
                    change_TX_message();
                    Ignore = true;
                }
            }

            // Protocol_Update fires once per call if the destination, state or option bits
            // changed; same destination and state with new option 0x01 writes the bits and still
            // raises it.
            if (the_TX_message.Protocol_Option_bits != (Protocol_Option_Bits_e)_Protocol_Option)
                the_TX_message.Protocol_Option_bits = (Protocol_Option_Bits_e)_Protocol_Option;
            else
                if (!changed)
                    return;

            Protocol_Changed_Delegate temp;
            temp = Protocol_Update;
            if (temp != null)
            {
                temp(this);
            }
        }

        /// <summary>
        /// Only queues the message; it replaces the current one at the next answer, timeout or
        /// disabling, and null cancels a swap not yet made.
        /// </summary>
        public void Set_TX_Message(ISV_Message _next_TX_msg)
        {
            next_TX_msg = _next_TX_msg;
        }

        public override void  Rx_Expected_Event(ISV_Message Rx_Message)
        {
            base.Rx_Expected_Event(Rx_Message);

            change_TX_message();

            switch (The_State)
            {
                case Protocol_State_Enum.Disabled:
                    break;

                case Protocol_State_Enum.Single_Step:
                    // Through the setter, Change_Dest disables the item and sets Ignore; its
                    // change_TX_message call finds nothing left to swap.
                    State = Protocol_State_Enum.Disabled;
                    break;

                case Protocol_State_Enum.Continuous:
                    break;

                default: /* cannot happen*/
                    break;
            }
        }
        
        public override void Rx_Expected_Event_Timeout(ISV_Message LastSentMessage)
        {
            // After a swap the base timeout handling is skipped, and the new message starts over
            // with retry_count at 0.
            if(!change_TX_message())
                base.Rx_Expected_Event_Timeout(LastSentMessage);
        }

        protected bool change_TX_message()
        {
            ISV_Message temp1;
            ISV_Message temp2;

            if ((temp2 = next_TX_msg) != null)
            {
                if (!ReferenceEquals(temp2, (temp1 = the_TX_message)))
                {
                    retry_count = 0;
                    if (temp1.Tracking != null)
                        the_TX_message.Tracking.TX_Message = null;

                    // An Undefined Destination carries the old Next_ID over; option bits and
                    // Sender_ID always come from the replaced message.
                    if (Destination != ID_types_e.Undefined)
                        next_TX_msg.Next_ID = Destination;
                    else
                        next_TX_msg.Next_ID = the_TX_message.Next_ID;

                    next_TX_msg.Protocol_Option_bits = the_TX_message.Protocol_Option_bits;
                    next_TX_msg.Sender_ID = the_TX_message.Sender_ID;
                    the_TX_message = next_TX_msg;
                    return true;
                }
            }

            return false;
        }

    };//end of TX_Sched_Item_Protocol_Class



}//end of namespace
