/*
 * Base for items a transmit scheduler runs. It holds the message to send, the flags the caller
 * reads (Action, Remove, Ignore, Is_Scheduled, Rx_Timed_Out), a retry counter and the Rx and
 * Finished events. Run hands out the current message and moves Action from Start to Run or Rerun.
 * The answer then comes in through Rx_Expected_Event, which clears the retries, or through
 * Rx_Expected_Event_Timeout or Rx_Wrong_Response, which each use up one retry. When the retries
 * run out, the item finishes with Timeout and asks to be removed.
 */
using System;

namespace SellaLia
{
    //Receiving_Item base class
    public abstract class TX_Scheduler_Item_Class : ITX_Scheduler_Item
    {

        //-------------------------------------------
        //Item support
        //-------------------------------------------

        virtual protected ISV_Message default_TX_message()
        {
            return the_TX_message;
        }

        virtual public string Name
        {
            get { return The_Name == null ? "" : The_Name; }
            set { The_Name = value; }
        }

        virtual public Finished_Reason_Enum Finished_Reason
        {
            get { return The_Finished_Reason; }

            set
            {
                // While Ignore is set, the reason is dropped and the item is not marked for
                // removal.
                if (!Ignore)
                {
                    The_Finished_Reason = value;
                    Remove = true;
                }
            }
        }

        virtual public Item_action_enum Action
        {
            get { return The_Action; }

            set
            {
                if (The_Action != value)
                    The_Action = value;

                // Every assignment, even of the same action, clears Ignore.
                The_Ignore = false;
            }
        }

        virtual public bool Ignore
        {
            get { return The_Ignore; }
            set { The_Ignore = value; }
        }

        virtual public bool Remove
        {
            get { return The_Remove; }
            set { The_Remove = value; }
        }

        virtual public bool Is_Scheduled
        {
            get { return The_Is_Scheduled; }

            set 
            {
                // Unscheduling resets the item to Start and clears Remove, so when it is scheduled
                // again a subclass's Run starts its work over.
                if(!value)
                {
                    The_Action = Item_action_enum.Start;
                    Remove = false;
                }
                The_Is_Scheduled = value; 
            }
        }

        virtual public bool Rx_Timed_Out
        {
            get { return The_Rx_Timed_Out; }
            set { The_Rx_Timed_Out = value; }
        }

        virtual public bool Rx_Right_Resp
        {
            get { return The_Rx_Right_Resp; }
            set { The_Rx_Right_Resp = value; }
        }

        virtual public bool Continue
        {
            get { return The_Continue; }
            set { The_Continue = value; }
        }

        virtual public ISV_Message TX_message
        {
            get { return the_TX_message; }
        }

        virtual public byte Retry_Count_Max
        {
            get { return (5); }
        }

        virtual public event Rx_delegate Rx;
            

        virtual protected void raise_Rx(ISI_Finished value0, ISV_Message value1)
        {
            // Copies the delegate first, so an unsubscribe between the check and the call cannot
            // leave a null.
            Rx_delegate temp = Rx;
            if (temp != null)
            {
                temp(value0, value1);
            }
        }

        virtual public event SI_Finished_Delegate Finished;
            

        virtual protected void raise_Finished(ISI_Finished value0, Finished_Reason_Enum value1)
        {
            SI_Finished_Delegate temp = Finished;
            if (temp != null)
            {
                temp(value0, value1);
            }
        }

        virtual public void raiseFinished()
        {
            // Reports whatever Finished_Reason holds at this moment.
            raise_Finished(this, Finished_Reason);
        }



        protected ISV_Message the_TX_message;
        protected string The_Name;
        protected Item_action_enum The_Action;

        protected bool The_Ignore;
        protected bool The_Remove;
        protected Finished_Reason_Enum The_Finished_Reason;
        protected bool The_Is_Scheduled;
        protected bool The_Rx_Timed_Out;
        protected bool The_Rx_Right_Resp;
        protected bool The_Continue;



        protected byte retry_count;

        /// <summary>
        /// With the default maximum of 5, the first five failures return false and raise the count
        /// from 1 to 5; the sixth returns true and resets the count to 0.
        /// </summary>
        protected bool retry_exceeded()
        {
            if (retry_count < Retry_Count_Max)
            {
                ++retry_count;
                return false;
            }
            else
            {
                retry_count = 0;
                return true;
            }
        }

        virtual protected bool Check_Continue_Tx()
        {
            bool continue_tx;
            // When the retries run out, the item finishes with Timeout, which also marks it for
            // removal unless Ignore is set.
            if (retry_exceeded())
            {
                Finished_Reason = Finished_Reason_Enum.Timeout;
                continue_tx = false;
            }
            else
                continue_tx = true;
            return continue_tx;
        }

        //-------------------------------------------
        //Constructor and destructor
        //-------------------------------------------

        //default constructor
        public TX_Scheduler_Item_Class()
        {
            the_TX_message = null;
            The_Name = null;
            The_Action = Item_action_enum.Start;
            The_Remove = false;
            The_Finished_Reason = Finished_Reason_Enum.Completed;
            The_Is_Scheduled = false;
            The_Rx_Timed_Out = false;
            The_Rx_Right_Resp = false;
            The_Continue = false;
            retry_count = 0;
        }

        //-------------------------------------------
        // communications interface
        //-------------------------------------------

        virtual public void Rx_Event(ISV_Message Rx_Message, bool Addressed_To_Us)
        {
        }

        virtual public void Rx_Expected_Event(ISV_Message Last_Received_Message)
        {
            // A right answer clears the retry count, so only failures in a row are counted.
            retry_count = 0;
            Rx_Right_Resp = true;
            raise_Rx(this, Last_Received_Message);
        }

        virtual public void Rx_Expected_Event_Timeout(ISV_Message LastSentMessage)
        {
            if (Check_Continue_Tx())
            {
                // Rx_Timed_Out is set only when the message has Tracking; the message itself is
                // left unchanged here.
                if (the_TX_message.Tracking != null)
                    Rx_Timed_Out = true;
            }
        }

        virtual public void Rx_Wrong_Response()
        {
            Check_Continue_Tx();
        }


        virtual public ISV_Message Run()
        {
            // Continue selects Run, otherwise Rerun; either way Action leaves Start, which
            // subclasses test to recognise the first call.
            if (The_Continue)
                Action = Item_action_enum.Run;
            else
                Action = Item_action_enum.Rerun;
            return (the_TX_message);
        }

    };//end of TX_Scheduler_Item_Class



}//end of namespace
