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

        public unsafe TX_Tracking_Struct(ISV_Message _TX_Message, Timeouts_uClass* _timeouts)
        {
            TX_Message = _TX_Message;
            timeouts = _timeouts;
        }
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

        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool A_0)
        {
            unsafe{
            if (A_0)
            {
                Timeouts_uClass* ptr = this.timeouts;
                if ((ptr != null))
                {
                    Module1.delete((void*)ptr);
                }
            }
            }
        }
        public unsafe bool Add_Tracking(ISV_Message _TX_Message)
        {
            TX_Message = _TX_Message;
            Timeouts_uClass* new_timeouts;
            unsafe{
            Timeouts_uClass* ptr = (Timeouts_uClass*)Module1.@new(32u);
            bool flag = false;
            try
            {
                if (ptr != null)
                {
                    new_timeouts = Module1.aqg(ptr, (ushort)_TX_Message.Response_Timeout);
                    flag = true;
                }
                else
                {
                    new_timeouts = null;
                    flag = true;
                }
            }
            finally
            {
                if (!flag)
                {
                    Module1.delete((void*)ptr);
                }
            }
            timeouts = new_timeouts;
            return Module1.aqh(new_timeouts);
            }
        }

        // Check if the tracked message returned the expected response
        public unsafe TrackingEnum Manage_Tracking(bool* update_completed)
        {
            if (this.TX_Message == null)
            {
                *update_completed = true;
                return TrackingEnum.NoTracking;
            }
            *update_completed = Module1.aqi(timeouts);
            if (Module1.aqf(timeouts))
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

        public TX_Tracking_Struct the_tracking;

        public Response_Filter_Delegate the_Response_Filter;   

        public abstract uint Response_Timeout { get; }
        protected abstract string Message_Acronym { get; }
        protected abstract Format_ID_e Expected_Format { get; }
        protected abstract byte Expected_MLength { get; }

        public virtual unsafe SV_Packet_Class* Packet 
        { get { return (this.thePacket); } set { this.thePacket = value; } }

        // the receive filter if there is one
        public virtual Response_Filter_Delegate Response_Filter
        { get { return the_Response_Filter; } set { the_Response_Filter = value; } }

        
        public virtual TX_Tracking_Struct Tracking { get { return (the_tracking); } set { the_tracking = value; } }

        // Keep track of <u_n packets received since last completion of mess_n
        virtual public ushort Received_Packet_Count { get { return Module1.adl; } }
        virtual public ushort Sent_Packet_Count { get { return Module1.adj; } }
        

        // Defines the default comm sequence for messages that do not override.
        virtual public UInt16 commsequence { get { unsafe{ return (*(ushort*)((byte*)this.thePacket +8)); }} }

        // Constructor 2, Copy from an Template Message Object
        unsafe public SV_Message(SV_Message Template)
        {                    
            SV_Packet_Class* ptr = (SV_Packet_Class*)Module1.@new(28u);
            bool constructed = false;
            SV_Packet_Class* new_packet;
            try
            {
                if (ptr != null)
                {
                    Packet_Data_Struct* packet_data = (Packet_Data_Struct*)Module1.@new(49u);
                    new_packet = Module1.anc(ptr, packet_data);
                }
                else
                {
                    new_packet = null;
                }
                constructed = true;
            }
            finally
            {
                if (!constructed)
                {
                    Module1.delete((void*)ptr);
                }
            }
            this.thePacket = new_packet;
            Copy_Packet_From(Template);
        }

        // Constructor 3, Copy from a packet
        unsafe public SV_Message(SV_Packet_Class* _Packet, Response_Filter_Delegate Resp_Filter)
        {
            thePacket = _Packet;
            
            the_tracking = null;

            if (Resp_Filter == null)
            { the_Response_Filter = new Response_Filter_Delegate(this.Default_Response_Filter); }
            else
            { the_Response_Filter = Resp_Filter; }
        }

        unsafe protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool A_0)
        {
            if (A_0)
            {
                SV_Packet_Class* ptr = this.thePacket;
                if ((ptr != null))
                {
                    Module1.ane(ptr);
                    Module1.delete((void*)ptr);
                }
            }
        }
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        public static ID_types_enum Default_ID = ID_types_enum.ID_NONE;

        //
        // When a message is copied into another message, make sure that the destination inherits what it needs
        virtual public void Copy_Packet_From(ISV_Message Template)
        {
            avi(Template);
        }


        virtual public Response_Filter_Delegate get_Default_Resp_Filter()
        {
            return new Response_Filter_Delegate(this.Default_Response_Filter);
        }// default handler
        virtual public unsafe void setAsReceived(byte* _CRC_buffer)
        {
            Module1.anf(Packet, _CRC_buffer);
        }
        virtual public void setAsReceived()
        {
            unsafe{Module1.anf(Packet);}
        }
        virtual public void setAsTransmitted()
        {
            unsafe{Module1.ang(Packet);}
        }
        // Returns a string built with comma separated values of the outer message fields
        // Superclasses should add to the end of this string.
        virtual public string ToCSV()
        {
            return ToCSV(true);
        }
        unsafe protected string Get_Timestamp()
        {
            StringBuilder ts = new StringBuilder();
            ts.AppendFormat("{0:D2}:{1:D2}:{2:D3}", *((ushort*)((byte*)this.Packet + 20)), *((ushort*)((byte*)this.Packet + 22)), *((ushort*)((byte*)this.Packet + 24)));
            return ts.ToString();
        }

    }
}
