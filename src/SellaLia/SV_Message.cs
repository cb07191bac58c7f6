/*
 * Messages wrap a natively allocated packet, and their header properties read and write bit fields
 * directly in its frame bytes. A message is built one of three ways: for a new outgoing frame, by
 * allocating and initialising a packet; from a template, by copying its packet into fresh memory;
 * or over a received packet, which it then owns. Received frames are classified by Get_PM_Type
 * from format byte and payload length, and allocate_SV_Message builds the matching class, with
 * SV_Unconverted_Message for anything else. TX_Tracking_Struct starts a native timeout sized from
 * a sent message's Response_Timeout and later reports whether the reply is still awaited or
 * overdue. Set_All_NM_Timeouts and Set_All_Default_Timeouts switch every class's static response
 * timeout between network mode and its default.
 */
using ds30Loader;
using System;
using System.Text;
using System.Runtime.InteropServices;

using SellaLia;

namespace SellaLia
{
    // Class to track timesouts
    public class TX_Tracking_Struct : IDisposable
    {
        // message being tracked
        public ISV_Message TX_Message;

        // Time value when tracking started
        unsafe public Timeouts_uClass* timeouts;

        /// <summary>
        /// The tracker takes ownership of the timeout object; Dispose deletes it.
        /// </summary>
        public unsafe TX_Tracking_Struct(ISV_Message _TX_Message, Timeouts_uClass* _timeouts)
        {
            TX_Message = _TX_Message;
            timeouts = _timeouts;
        }
        /// <summary>
        /// Without a message, Manage_Tracking reports NoTracking until Add_Tracking is called.
        /// </summary>
        public unsafe TX_Tracking_Struct()
        {
            TX_Message  = null;
            timeouts    = null;
        }
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Frees the native timeout object only on an explicit Dispose (disposing true).
        /// </summary>
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            unsafe{
            if (disposing)
            {
                Timeouts_uClass* ptr = this.timeouts;
                if ((ptr != null))
                {
                    Globals.delete((void*)ptr);
                }
            }
            }
        }
        /// <summary>
        /// Builds and starts a timeout object sized from the message's Response_Timeout, cast to 16
        /// bits, and returns what Globals.Start reports.
        /// </summary>
        public unsafe bool Add_Tracking(ISV_Message _TX_Message)
        {
            TX_Message = _TX_Message;
            Timeouts_uClass* new_timeouts;
            unsafe{
            // 32 bytes are requested for the Timeouts_uClass object; a null allocation leaves
            // timeouts null and passes null to Start.
            Timeouts_uClass* ptr = (Timeouts_uClass*)Globals.@new(32u);
            bool constructed = false;
            try
            {
                if (ptr != null)
                {
                    new_timeouts = Globals.Timeouts_Init(ptr, (ushort)_TX_Message.Response_Timeout);
                    constructed = true;
                }
                else
                {
                    new_timeouts = null;
                    constructed = true;
                }
            }
            finally
            {
                // Reached only if Timeouts_Init throws: the raw block is deleted so it is not
                // leaked; on a normal return it belongs to new_timeouts.
                if (!constructed)
                {
                    Globals.delete((void*)ptr);
                }
            }
            timeouts = new_timeouts;
            return Globals.Start(new_timeouts);
            }
        }

        // Check if the tracked message returned the expected response
        public unsafe TrackingEnum Manage_Tracking(bool* update_completed)
        {
            // No message means nothing to wait for: the update counts as complete.
            if (this.TX_Message == null)
            {
                *update_completed = true;
                return TrackingEnum.NoTracking;
            }
            *update_completed = Globals.Update(timeouts);
            // Update's result is passed to the caller whatever the outcome; expiry alone decides
            // between StillTracking and RXTimedOut.
            if (!Globals.IsExpired(timeouts))
            {
                return TrackingEnum.StillTracking;
            }
            return TrackingEnum.RXTimedOut;
        }
    }

    // Abstract Class for SV_Messages of all types
    public abstract partial class SV_Message : ISV_Message, IDisposable
    {
        // Receiver can choose to have the packet linked to message, or record fields individually
        public unsafe SV_Packet_Class*  thePacket;

        /// <summary>
        /// Null for messages built over a received packet.
        /// </summary>
        public TX_Tracking_Struct the_tracking;

        /// <summary>
        /// Decides whether an incoming message counts as the reply; Default_Response_Filter when
        /// none is given.
        /// </summary>
        public Response_Filter_Delegate the_Response_Filter;   

        /// <summary>
        /// Milliseconds handed to Timeouts_Init by TX_Tracking_Struct.Add_Tracking.
        /// </summary>
        public abstract uint Response_Timeout { get; }
        protected abstract string Message_Acronym { get; }
        /// <summary>
        /// Expected_Format and Expected_MLength fill the header in the outgoing-message
        /// constructor; Message_Acronym names the message in ToCSV.
        /// </summary>
        protected abstract Format_ID_e Expected_Format { get; }
        protected abstract byte Expected_MLength { get; }

        /// <summary>
        /// The packet this message frees in Dispose.
        /// </summary>
        public virtual unsafe SV_Packet_Class* Packet 
        { get { return (this.thePacket); } set { this.thePacket = value; } }

        // the receive filter if there is one
        public virtual Response_Filter_Delegate Response_Filter
        { get { return the_Response_Filter; } set { the_Response_Filter = value; } }

        
        public virtual TX_Tracking_Struct Tracking { get { return (the_tracking); } set { the_tracking = value; } }

        // Keep track of <u_n packets received since last completion of mess_n
        virtual public ushort Received_Packet_Count { get { return Globals.Packets_Received; } }
        /// <summary>
        /// Both counters are the global totals from Globals, not counts for this message.
        /// </summary>
        virtual public ushort Sent_Packet_Count { get { return Globals.Packets_Sent; } }
        

        // Defines the default comm sequence for messages that do not override.
        virtual public UInt16 commsequence { get { unsafe{ return this.thePacket->comm_sequence; }} }

        // Constructor 2, Copy from an Template Message Object
        unsafe public SV_Message(SV_Message Template)
        {                    
            // Fresh packet memory, so the copy never shares the template's packet; the filter
            // stays null here and Copy_Packet_Data installs the default.
            SV_Packet_Class* ptr = (SV_Packet_Class*)Globals.@new((uint)sizeof(SV_Packet_Class));
            bool constructed = false;
            SV_Packet_Class* new_packet;
            try
            {
                if (ptr != null)
                {
                    Packet_Data_Struct* packet_data = (Packet_Data_Struct*)Globals.@new((uint)sizeof(Packet_Data_Struct));
                    new_packet = Globals.SV_Packet_Init(ptr, packet_data);
                }
                else
                {
                    new_packet = null;
                }
                // Set after SV_Packet_Init returns; if it throws, finally deletes the packet
                // block.
                constructed = true;
            }
            finally
            {
                if (!constructed)
                {
                    Globals.delete((void*)ptr);
                }
            }
            this.thePacket = new_packet;
            // Runs after thePacket is set, since the copy writes into it.
            Copy_Packet_From(Template);
        }

        // Constructor 3, Copy from a packet
        unsafe public SV_Message(SV_Packet_Class* _Packet, Response_Filter_Delegate Resp_Filter)
        {
            // The received packet is adopted, not copied: this message now frees it in Dispose.
            thePacket = _Packet;
            
            the_tracking = null;

            if (Resp_Filter == null)
            { the_Response_Filter = new Response_Filter_Delegate(this.Default_Response_Filter); }
            else
            { the_Response_Filter = Resp_Filter; }
        }

        /// <summary>
        /// The data block is freed before the packet, because the pointer to it lives inside the
        /// packet.
        /// </summary>
        unsafe protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                SV_Packet_Class* ptr = this.thePacket;
                if ((ptr != null))
                {
                    Globals.SV_Packet_Free_Data(ptr);
                    Globals.delete((void*)ptr);
                }
            }
        }
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        public static ID_types_e Default_ID = ID_types_e.Undefined;

        //
        // When a message is copied into another message, make sure that the destination inherits what it needs
        virtual public void Copy_Packet_From(ISV_Message Template)
        {
            Copy_Packet_Data(Template);
        }


        /// <summary>
        /// A new delegate bound to this instance, so the reply check compares against this
        /// message's Next_ID.
        /// </summary>
        virtual public Response_Filter_Delegate get_Default_Resp_Filter()
        {
            return new Response_Filter_Delegate(this.Default_Response_Filter);
        }// default handler
        /// <summary>
        /// Hands the packet, and here the CRC bytes, to Globals to mark it received.
        /// </summary>
        virtual public unsafe void setAsReceived(byte* _CRC_buffer)
        {
            Globals.Packet_Set_As_Received(Packet, _CRC_buffer);
        }
        virtual public void setAsReceived()
        {
            unsafe{Globals.Packet_Set_As_Received(Packet);}
        }
        virtual public void setAsTransmitted()
        {
            unsafe{Globals.Packet_Set_As_Transmitted(Packet);}
        }
        // Returns a string built with comma separated values of the outer message fields
        // Superclasses should add to the end of this string.
        virtual public string ToCSV()
        {
            // A complete line, with no trailing comma.
            return ToCSV(true);
        }
        unsafe protected string Get_Timestamp()
        {
            StringBuilder ts = new StringBuilder();
            // Minute, second and millisecond only: 5, 7 and 42 give "05:07:042".
            ts.AppendFormat("{0:D2}:{1:D2}:{2:D3}", this.Packet->minute, this.Packet->second, this.Packet->millisecond);
            return ts.ToString();
        }

        // Constructor 1, a new message of this class from the PC to _Dest
        unsafe public SV_Message(ID_types_e _Dest, Protocol_Option_Bits_e _Protocol_Option, Response_Filter_Delegate Resp_Filter)
            : this(Globals.SV_Packet_Init((SV_Packet_Class*)Globals.@new((uint)sizeof(SV_Packet_Class)), (Packet_Data_Struct*)Globals.@new((uint)sizeof(Packet_Data_Struct))), Resp_Filter)
        {
            // The header is written only after the chained constructor has installed the packet,
            // as each setter writes through Frame; the chained constructor also installs the
            // default filter when Resp_Filter is null.
            Format = Expected_Format;
            MLength = Expected_MLength;
            Sender_ID = ID_types_e.Diagnostic_Computer;
            Next_ID = _Dest;
            Protocol_Option_bits = _Protocol_Option;
        }

        // The header fields in the frame (layout in Native_Packet.cs)
        unsafe protected byte* Frame { get { return (byte*)this.thePacket->data; } }
        /// <summary>
        /// Byte 1 holds the payload length plus 5: MLength 36 is stored as 41.
        /// </summary>
        unsafe virtual public byte MLength { get { return (byte)(Frame[1] - 5); } set { Frame[1] = (byte)(value + 5); } }
        unsafe virtual public Format_ID_e Format { get { return (Format_ID_e)Frame[2]; } set { Frame[2] = (byte)value; } }
        /// <summary>
        /// Sender is the high nibble of byte 3 and Next the low one: sender 2 with next 5 gives
        /// 0x25; each setter keeps the other nibble.
        /// </summary>
        unsafe virtual public ID_types_e Sender_ID { get { return (ID_types_e)(Frame[3] >> 4); } set { Frame[3] = (byte)(((byte)value << 4) | (Frame[3] & 0x0F)); } }
        unsafe virtual public ID_types_e Next_ID { get { return (ID_types_e)(Frame[3] & 0x0F); } set { Frame[3] = (byte)((Frame[3] & 0xF0) | ((byte)value & 0x0F)); } }
        /// <summary>
        /// Two bits at the top of byte 4, so 0 to 3; Seq 2 with options 0x05 gives 0x85.
        /// </summary>
        unsafe virtual public byte Seq { get { return (byte)(Frame[4] >> 6); } set { Frame[4] = (byte)((value << 6) | (Frame[4] & 0x3F)); } }
        /// <summary>
        /// The low six bits of byte 4; setting them keeps Seq.
        /// </summary>
        unsafe virtual public Protocol_Option_Bits_e Protocol_Option_bits
        { get { return (Protocol_Option_Bits_e)(Frame[4] & 0x3F); } set { Frame[4] = (byte)((Frame[4] & 0xC0) | ((byte)value & 0x3F)); } }

        // A reply counts when it comes from the addressed device to the PC; message classes narrow the kind.
        virtual public bool Default_Response_Filter(ISV_Message Message_Packet)
        {
            // Sender must be the device this message was sent to, and the reply must be addressed
            // to the PC.
            return Message_Packet.Sender_ID == Next_ID && Message_Packet.Next_ID == ID_types_e.Diagnostic_Computer;
        }

        // time stamp, acronym, sender, next, seq, options, MLength, the frame's bytes in hex (read back by Globals.Packet_From_CSV_Line)
        unsafe virtual public string ToCSV([MarshalAs(UnmanagedType.U1)] bool full_line)
        {
            // The last field covers frame bytes 0 to Frame[1] + 1: with MLength 36, Frame[1] is
            // 41, so 43 bytes.
            string[] fields = { Get_Timestamp(), Message_Acronym, Sender_ID.ToString(), Next_ID.ToString(), Seq.ToString(),
                ((byte)Protocol_Option_bits).ToString(), MLength.ToString(), new string(Common.ring_extract(Frame, 0, (byte)(Frame[1] + 2))) };
            // With full_line false a trailing comma is added so subclasses can append their own
            // fields.
            return Globals.Return_CSV_Line(fields, (byte)fields.Length) + (full_line ? "" : ",");
        }

        // Copies the Template's packet (frame, sequence, time stamp) into this message's packet.
        unsafe public void Copy_Packet_Data(ISV_Message Template)
        {
            // The struct copy overwrites thePacket->data with the template's pointer; restoring
            // the saved one keeps each message on its own data block, so Dispose frees each block
            // once.
            Packet_Data_Struct* data = this.thePacket->data;
            *this.thePacket = *Template.Packet;
            this.thePacket->data = data;
            *data = *Template.Packet->data;
            // An existing filter, including one from the constructor, is kept.
            if (the_Response_Filter == null)
                the_Response_Filter = get_Default_Resp_Filter();
        }

        // The message class of a frame, by format and length; null when unknown.
        public static unsafe Type Get_PM_Type(SV_Packet_Class* _Packet)
        {
            byte* frame = (byte*)_Packet->data;
            // Length and format come from header bytes 1 and 2; a known format with an unexpected
            // length returns null.
            byte mlength = (byte)(frame[1] - 5);
            switch ((Format_ID_e)frame[2])
            {
                case Format_ID_e.Process_Packet_Message: if (mlength == 36) return typeof(SV_Process_Packet_Message); break;
                case Format_ID_e.Vehicle_Data_Message: if (mlength == 24) return typeof(SV_Vehicle_Data_Message); break;
                case Format_ID_e.Command_Message: if (mlength == 5) return typeof(SV_Command_Message); break;
                case Format_ID_e.Protocol_Message: if (mlength == 0) return typeof(SV_Keep_Alive_Message); break;
                case Format_ID_e.Request_Data_Read_Message: if (mlength == 8) return typeof(SV_Request_Data_Read_Message); break;
                case Format_ID_e.Request_Data_Write_Message: if (mlength == 40) return typeof(SV_Request_Data_Write_Message); break;
                case Format_ID_e.Data_Response_Message:
                    if (mlength == 36) return typeof(SV_DR_Find_Center_Message);
                    // A 40-byte data response is the input-values class only when bytes 5 and 6
                    // are Special_Locations and Input_Values; a 36-byte one is the find-center
                    // class.
                    if (mlength == 40)
                        return frame[5] == (byte)Data_Type_Enum.Special_Locations && frame[6] == (byte)Spec_Data_ID_e.Input_Values ? typeof(SV_DR_Input_Values_Message) : typeof(SV_Data_Response_Message);
                    break;
            }
            return null;
        }

        // A message of the given class (from Get_PM_Type) over the packet; SV_Unconverted_Message for any other.
        public static unsafe ISV_Message allocate_SV_Message(Type type, SV_Packet_Class* _Packet)
        {
            // Exact type matches; a null type from Get_PM_Type falls through to
            // SV_Unconverted_Message.
            if (type == typeof(SV_Process_Packet_Message)) return new SV_Process_Packet_Message(_Packet);
            if (type == typeof(SV_Vehicle_Data_Message)) return new SV_Vehicle_Data_Message(_Packet);
            if (type == typeof(SV_Command_Message)) return new SV_Command_Message(_Packet);
            if (type == typeof(SV_Keep_Alive_Message)) return new SV_Keep_Alive_Message(_Packet);
            if (type == typeof(SV_Request_Data_Read_Message)) return new SV_Request_Data_Read_Message(_Packet);
            if (type == typeof(SV_Request_Data_Write_Message)) return new SV_Request_Data_Write_Message(_Packet);
            if (type == typeof(SV_DR_Find_Center_Message)) return new SV_DR_Find_Center_Message(_Packet);
            if (type == typeof(SV_DR_Input_Values_Message)) return new SV_DR_Input_Values_Message(_Packet);
            if (type == typeof(SV_Data_Response_Message)) return new SV_Data_Response_Message(_Packet);
            return new SV_Unconverted_Message(_Packet);
        }

        // In network mode every message class waits as long as the NM relinquish message.
        public static void Set_All_NM_Timeouts() { Set_All_Timeouts(true); }
        public static void Set_All_Default_Timeouts() { Set_All_Timeouts(false); }

        private static void Set_All_Timeouts(bool network_mode)
        {
            // Every listed class gets SV_NM_Relinquish_Message's default in network mode and its
            // own default otherwise.
            uint nm = SV_NM_Relinquish_Message.Default_Response_Timeout;
            SV_Unconverted_Message.Response_Class_Timeout = network_mode ? nm : SV_Unconverted_Message.Default_Response_Timeout;
            SV_Process_Packet_Message.Response_Class_Timeout = network_mode ? nm : SV_Process_Packet_Message.Default_Response_Timeout;
            SV_Vehicle_Data_Message.Response_Class_Timeout = network_mode ? nm : SV_Vehicle_Data_Message.Default_Response_Timeout;
            SV_Command_Message.Response_Class_Timeout = network_mode ? nm : SV_Command_Message.Default_Response_Timeout;
            SV_Keep_Alive_Message.Response_Class_Timeout = network_mode ? nm : SV_Keep_Alive_Message.Default_Response_Timeout;
            SV_Empty_Protocol_Message.Response_Class_Timeout = network_mode ? nm : SV_Empty_Protocol_Message.Default_Response_Timeout;
            SV_Ping_Message.Response_Class_Timeout = network_mode ? nm : SV_Ping_Message.Default_Response_Timeout;
            SV_Request_Data_Read_Message.Response_Class_Timeout = network_mode ? nm : SV_Request_Data_Read_Message.Default_Response_Timeout;
            SV_Request_Data_Write_Message.Response_Class_Timeout = network_mode ? nm : SV_Request_Data_Write_Message.Default_Response_Timeout;
            SV_Data_Response_Message.Response_Class_Timeout = network_mode ? nm : SV_Data_Response_Message.Default_Response_Timeout;
            SV_DR_Input_Values_Message.Response_Class_Timeout = network_mode ? nm : SV_DR_Input_Values_Message.Default_Response_Timeout;
            SV_DR_Find_Center_Message.Response_Class_Timeout = network_mode ? nm : SV_DR_Find_Center_Message.Default_Response_Timeout;
            SV_Control_Motor_Test_Message.Response_Class_Timeout = network_mode ? nm : SV_Control_Motor_Test_Message.Default_Response_Timeout;
        }
    }
}
