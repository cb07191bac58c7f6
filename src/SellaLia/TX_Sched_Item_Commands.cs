using System;
using System.Windows.Forms;


namespace SellaLia
{
    /// <summary>
    /// Overrides the default ping message to enable and disable the synchronizing sensors housekeeping
    /// </summary>
    public class TX_Sched_Item_Ping_Class : TX_Scheduler_Item_Class
    {

        //-------------------------------------------
        //Retry Handling
        //-------------------------------------------

        protected SV_Ping_Message Ping_message_packet;

        override protected bool Check_Continue_Tx()
        {
            //return
            //  false  = Ping is complete, or error
            //  true = Ping should resend to next sensor

            Rx_Right_Resp = true;

            if (Ping_message_packet.Next_ID == ID_types_e.Sensor_4) 
            {
                Finished_Reason = Finished_Reason_Enum.Completed;
                Ping_message_packet.Next_ID = ID_types_e.Control_Panel;
                return false;
            }
            else
            {
                Ping_message_packet.Next_ID = (ID_types_e)((byte)(Ping_message_packet.Next_ID) + 1);
                return true;
            }
        }

        //-------------------------------------------
        //Communications Handling
        //-------------------------------------------

        public TX_Sched_Item_Ping_Class()
        {
            the_TX_message = Ping_message_packet = new SV_Ping_Message(ID_types_e.Sensor_1, Protocol_Option_Bits_e.None);
        }

        public override void Rx_Expected_Event(ISV_Message Rx_Message)
        {
            base.Rx_Expected_Event(Rx_Message);

            Check_Continue_Tx();
        }


    }//end of TX_Sched_Item_Ping_Class


    /// <summary>
    /// Overrides the default generic command to send the broadcast character and NM_Relinquish_Controller command
    /// </summary>
    public class TX_Sched_Item_NM_Relinquish_Class : TX_Scheduler_Item_Class
    {

        //-------------------------------------------
        //Finish Event Handler
        //-------------------------------------------

        public override Finished_Reason_Enum Finished_Reason
        {
            set 
            { 
                base.Finished_Reason = value;
                Rx_Right_Resp = true;
                found_controller = false;
                TX_NM_Relinquish_Message.Next_ID = ID_types_e.Undefined;
            }
        }

        //-------------------------------------------
        //Retry Handling Cannot Retry
        //-------------------------------------------

        public override byte Retry_Count_Max
        {
            get { return (0); }
        }

        //-------------------------------------------
        //Communication Handling
        //-------------------------------------------

        public bool enabled;
        public bool found_controller;
        protected SV_NM_Relinquish_Message TX_NM_Relinquish_Message;

        public TX_Sched_Item_NM_Relinquish_Class()
        {
            enabled = false;
            found_controller = false;
            TX_NM_Relinquish_Message = new SV_NM_Relinquish_Message(ID_types_e.Undefined, Protocol_Option_Bits_e.Single_Step);
            Action = Item_action_enum.Start;
            Remove = true;
            the_TX_message = TX_NM_Relinquish_Message;
        }

        public override void Rx_Expected_Event(ISV_Message Rx_Message)
        {
            base.Rx_Expected_Event(Rx_Message);
            found_controller = false;
            Remove = true;
        }

    }//end of TX_Sched_Item_NM_Relinquish_Class


    /// <summary>
    /// Overrides the default generic command to send the NM_Request_Control_From_Station command
    /// </summary>
    public class TX_Sched_Item_Send_Once_Class : TX_Scheduler_Item_Class
    {
        //-------------------------------------------
        //Retry Handling
        //-------------------------------------------

        override public byte Retry_Count_Max
        {
            get { return (1); }
        }

        virtual public ISV_Message TX_message
        {
            set { the_TX_message = value; }
        }
        //-------------------------------------------
        //Communication Handling
        //-------------------------------------------

        public TX_Sched_Item_Send_Once_Class()
        {
            the_TX_message = null;
        }

        public TX_Sched_Item_Send_Once_Class(ISV_Message Message_To_Send)
        {
            the_TX_message = Message_To_Send;
        }


        public override ISV_Message Run()
        {

            Remove = true;
            return (base.Run());
        }

    }//end of TX_Sched_Item_Send_Once_Class


    /// <summary>
    /// Overrides the default NM_Relinquish_Controller packet to continuously transmit to the station while it does not respond
    /// </summary>
    public class TX_Sched_Item_Send_Continuous_Class : TX_Sched_Item_Send_Once_Class
    {

        public override byte Retry_Count_Max
        {
            get { return (3); }
        }

        virtual public ISV_Message TX_message
        {
            set { the_TX_message = value; }
        }

        public TX_Sched_Item_Send_Continuous_Class(ISV_Message Message_To_Send) : base(Message_To_Send)
        {
        }

        public override ISV_Message Run()
        {
            // keeps going until its owner removes it (Send_Once's Run marks it removed)
            bool removing = Remove;
            ISV_Message message = base.Run();
            Remove = removing;
            return (message);
        }

        public override void Rx_Expected_Event(ISV_Message Rx_Message)
        {
            base.Rx_Expected_Event(Rx_Message);
        }

    }//end of TX_Sched_Item_Send_Continuous_Class


}//end of namespace
