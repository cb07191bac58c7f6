using System;

namespace SellaLia
{
    public partial class Packet_Builder_Class : IDisposable
    {
        public unsafe Rx_Noise_Class* noise_obj;
        public unsafe RX_Stat_Class* PC_Acc_Bytes_Stat;
        protected bool noCRC;
        protected Receiver_State_Enum receiverState;
        protected sbyte packet_len;
        protected sbyte starti_req;
        protected sbyte byte_count_req;
        protected unsafe Packet_Data_Struct* buffer;
        protected ushort received_CRC;
        protected unsafe Calculate_CRC_Class* CRC_obj;
        protected Type new_packet_type;

        public unsafe Packet_Builder_Class()
        {
            noise_obj = (Rx_Noise_Class*)Globals.@new((uint)sizeof(Rx_Noise_Class));
            PC_Acc_Bytes_Stat = (RX_Stat_Class*)Globals.@new((uint)sizeof(RX_Stat_Class));
            buffer = (Packet_Data_Struct*)Globals.@new(49u);
            CRC_obj = (Calculate_CRC_Class*)Globals.@new((uint)sizeof(Calculate_CRC_Class));
            noCRC = false;
            new_packet_type = null;
            setState(Receiver_State_Enum.TXBLOCK_CHR);
        }

        /// <summary>Checks the bytes the current state asked for and moves on.
        /// Returns -1 to reject them, else a BuildPacket_Enum value.</summary>
        protected unsafe sbyte CheckPacket()
        {
            byte* frame = (byte*)buffer;
            switch (receiverState)
            {
                case Receiver_State_Enum.TXBLOCK_CHR:
                    if (frame[0] != (byte)245)
                        return (sbyte)-1;
                    setState(Receiver_State_Enum.Length);
                    return (sbyte)BuildPacket_Enum.Building;
                case Receiver_State_Enum.Length:
                    if (frame[1] < (byte)5 || frame[1] > (byte)47)
                        return (sbyte)-1;
                    setState(Receiver_State_Enum.Remaining_Packet);
                    return (sbyte)BuildPacket_Enum.Building;
                case Receiver_State_Enum.Remaining_Packet:
                    received_CRC = *(ushort*)(frame + frame[1]);
                    if (!noCRC && received_CRC != CRC_obj->Calculate(frame, frame[1]))
                        return (sbyte)-1;
                    SV_Packet_Class packet = new SV_Packet_Class();
                    packet.data = buffer;
                    new_packet_type = SV_Message.Get_PM_Type(&packet);
                    if (!Globals.Stat_Add_Bytes(PC_Acc_Bytes_Stat, (byte)(frame[1] + 2), (byte)0))
                        throw new ApplicationException("RX_Stat_Class: failed updating performance counters.");
                    setState(Receiver_State_Enum.Done);
                    return (sbyte)(new_packet_type == null ? BuildPacket_Enum.Unknown_Pkt_Type : BuildPacket_Enum.Done);
            }
            return (sbyte)BuildPacket_Enum.Done;
        }

        /// <summary>After BuildPacket returned Done or Unknown_Pkt_Type: a new packet holding a copy of the frame.</summary>
        public unsafe SV_Packet_Class* New_Packet()
        {
            SV_Packet_Class* packet = Globals.SV_Packet_Init((SV_Packet_Class*)Globals.@new(28u), (Packet_Data_Struct*)Globals.@new(49u));
            *packet->data = *buffer;
            return packet;
        }

        public bool getIgnore_CRC()
        {
            return noCRC;
        }

        public void setIgnore_CRC(bool value)
        {
            noCRC = value;
        }

        public byte getBytes_requested()
        {
            return (byte)byte_count_req;
        }

        public Receiver_State_Enum getReceiver_State()
        {
            return receiverState;
        }

        public unsafe sbyte* getBuffer()
        {
            Receiver_State_Enum c = receiverState;
            if (c == Receiver_State_Enum.TXBLOCK_CHR)
                return (sbyte*)buffer;
            if (c != Receiver_State_Enum.Length)
            {
                if (c != Receiver_State_Enum.Remaining_Packet)
                    return (sbyte*)0;
                return (sbyte*)((long)starti_req + (long)buffer);
            }
            return (sbyte*)((long)buffer + 1L);
        }

        public unsafe sbyte* get_CRC_buffer()
        {
            Packet_Data_Struct* packet_Data_StructPtr1 = buffer;
            byte num = *((byte*)packet_Data_StructPtr1 + 1L);
            if ((uint)(byte)((uint)num - 2U) <= 48U)
                return (sbyte*)((long)(byte)num + (long)packet_Data_StructPtr1);
            return (sbyte*)0;
        }

        public unsafe void set_CRC_buffer(sbyte* _CRC_buffer)
        {
            Packet_Data_Struct* packet_Data_StructPtr = buffer;
            byte num = *((byte*)packet_Data_StructPtr + 1L);
            if ((uint)(byte)((uint)num - 2U) <= 48U)
                Globals.memcpy_s((void*)((long)(byte)num + (long)packet_Data_StructPtr), 2U, (void*)_CRC_buffer, 2U);
        }

        /// <summary>Change the state in a uniform manner.</summary>
        protected unsafe void setState(Receiver_State_Enum state)
        {
            switch (state)
            {
                case Receiver_State_Enum.TXBLOCK_CHR:
                    starti_req = (sbyte)0;
                    byte_count_req = (sbyte)1;
                    break;
                case Receiver_State_Enum.Length:
                    byte_count_req = (sbyte)1;
                    break;
                case Receiver_State_Enum.Remaining_Packet:
                    byte_count_req = (sbyte)((int)*((byte*)buffer + 1L) - (int)starti_req + 2);
                    break;
                case Receiver_State_Enum.Done:
                    byte_count_req = (sbyte)0;
                    break;
            }
            receiverState = state;
        }

        /// <summary>Like reject, but takes an argument.</summary>
        protected unsafe void ireject(byte count)
        {
            Globals.Noise_Add(noise_obj, (byte*)buffer, count);
            if (!Globals.Stat_Add_Bytes(PC_Acc_Bytes_Stat, (byte)0, count))
                throw new ApplicationException("RX_Stat_Class: failed updating performance counters.");
            setState(Receiver_State_Enum.TXBLOCK_CHR);
        }

        /// <summary>Search for the next possible TXBLOCK_CHR in the range.
        /// Return 0 if none found.</summary>
        protected unsafe byte find_next_TXBLOCK_CHAR(byte count)
        {
            byte num = (byte)1;
            Packet_Data_Struct* packet_Data_StructPtr = buffer;
            while ((uint)num < (uint)count)
            {
                if (*((byte*)packet_Data_StructPtr + (long)num) == (byte)245)
                    return num;
                num = (byte)((uint)num + 1U);
            }
            return (byte)0;
        }

        /// <summary>Static functions
        /// </summary>
        public static unsafe ISV_Message convert_to_message(string Line)
        {
            SV_Packet_Class* sVPacketClassPtr = Globals.Packet_From_CSV_Line(Line);
            if (sVPacketClassPtr != null)
            {
                Type pmType = SV_Message.Get_PM_Type(sVPacketClassPtr);
                if (pmType == (Type)null)
                    return (ISV_Message)null;
                else
                    return SV_Message.allocate_SV_Message(pmType, sVPacketClassPtr);
            }
            else
                return (ISV_Message)null;
        }

        private unsafe void release_native()
        {
            Rx_Noise_Class* rxNoiseClassPtr = noise_obj;
            if ((IntPtr)rxNoiseClassPtr != (IntPtr)0)
            {
                Globals.Noise_Clear(rxNoiseClassPtr);
                Globals.delete((void*)rxNoiseClassPtr);
            }
            Globals.delete((void*)PC_Acc_Bytes_Stat);
            Globals.delete((void*)buffer);
            Calculate_CRC_Class* calculateCrcClassPtr = CRC_obj;
            if ((IntPtr)calculateCrcClassPtr == (IntPtr)0)
                return;
            Globals.delete((void*)calculateCrcClassPtr);
        }

        public void ClearState()
        {
            setState(Receiver_State_Enum.TXBLOCK_CHR);
        }

        public unsafe BuildPacket_Enum BuildPacket(byte available_byte_count)
        {
            if (available_byte_count == (byte)0)
            {
                if (PC_Acc_Bytes_Stat->update_Running_Stats())
                    return BuildPacket_Enum.Building;
                throw new ApplicationException("RX_Stat_Class: failed updating performance counters.");
            }
            sbyte result;
            while (true)
            {
                if (available_byte_count < byte_count_req)
                {
                    byte_count_req = (sbyte)((int)byte_count_req - (int)available_byte_count);
                    starti_req = (sbyte)((int)starti_req + (int)available_byte_count);
                    result = (sbyte)0;
                    break;
                }
                available_byte_count = (byte)((int)available_byte_count - (int)byte_count_req);
                starti_req = (sbyte)((int)starti_req + (int)byte_count_req);
                result = CheckPacket();
                if (result == (sbyte)-1)
                {
                    result = (sbyte)0;
                    sbyte received = starti_req;
                    byte next_start = find_next_TXBLOCK_CHAR((byte)received);
                    if (next_start != (byte)0)
                    {
                        available_byte_count = (byte)((int)received - (int)next_start);
                        ireject(next_start);
                        Packet_Data_Struct* packet_Data_StructPtr1 = buffer;
                        Globals.memmove_s((void*)packet_Data_StructPtr1, (byte)49, (void*)((byte*)packet_Data_StructPtr1 + (long)next_start), available_byte_count);
                    }
                    else
                        ireject((byte)received);
                }
                if ((int)available_byte_count == 0 || receiverState == Receiver_State_Enum.Done)
                    break;
            }
            return (BuildPacket_Enum)result;
        }

        public void reject()
        {
            ireject((byte)starti_req);
        }

        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
                release_native();
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

    }
}
