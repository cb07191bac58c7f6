/*
 * Assembles framed packets from a byte stream that the caller feeds in pieces into one natively
 * allocated buffer. The caller asks getBytes_requested how many bytes the current state needs and
 * getBuffer where to write them, writes those bytes, then passes the count to BuildPacket.
 * BuildPacket drives a state machine through CheckPacket and setState (TXBLOCK_CHR, Length,
 * Remaining_Packet, Done), which share receiverState, starti_req and byte_count_req. On a rejected
 * frame it resynchronises at the next byte 245 and reports the skipped bytes as noise and in the
 * byte stats. Done holds until ClearState or reject() resets to TXBLOCK_CHR.
 */
using System;

namespace SellaLia
{
    public partial class Packet_Builder_Class : IDisposable
    {
        /// <summary>
        /// Native objects from Globals.@new; release_native frees them, so Dispose must run exactly
        /// once.
        /// </summary>
        public unsafe Rx_Noise_Class* noise_obj;
        public unsafe RX_Stat_Class* PC_Acc_Bytes_Stat;
        protected bool noCRC;
        protected Receiver_State_Enum receiverState;
        protected sbyte packet_len;
        /// <summary>
        /// Offset in buffer where the next requested bytes go, which is also the number of frame
        /// bytes received so far.
        /// </summary>
        protected sbyte starti_req;
        /// <summary>
        /// Bytes still needed before CheckPacket can judge the current state.
        /// </summary>
        protected sbyte byte_count_req;
        protected unsafe Packet_Data_Struct* buffer;
        protected ushort received_CRC;
        protected unsafe Calculate_CRC_Class* CRC_obj;
        /// <summary>
        /// Message type of the last completed frame, or null if SV_Message did not recognise it.
        /// </summary>
        protected Type new_packet_type;

        public unsafe Packet_Builder_Class()
        {
            noise_obj = (Rx_Noise_Class*)Globals.@new((uint)sizeof(Rx_Noise_Class));
            PC_Acc_Bytes_Stat = (RX_Stat_Class*)Globals.@new((uint)sizeof(RX_Stat_Class));
            buffer = (Packet_Data_Struct*)Globals.@new((uint)sizeof(Packet_Data_Struct));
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
                    if (frame[0] != 245)
                        return -1;
                    setState(Receiver_State_Enum.Length);
                    return (sbyte)BuildPacket_Enum.Building;
                case Receiver_State_Enum.Length:
                    if (frame[1] < 5 || frame[1] > 47)
                        return -1;
                    setState(Receiver_State_Enum.Remaining_Packet);
                    return (sbyte)BuildPacket_Enum.Building;
                case Receiver_State_Enum.Remaining_Packet:
                    // frame[1] is the offset of the two CRC bytes, read as a ushort in machine
                    // byte order; the CRC covers frame[0] to frame[frame[1]-1].
                    received_CRC = *(ushort*)(frame + frame[1]);
                    if (!noCRC && received_CRC != CRC_obj->Calculate(frame, frame[1]))
                        return -1;
                    SV_Packet_Class packet = new SV_Packet_Class();
                    packet.data = buffer;
                    new_packet_type = SV_Message.Get_PM_Type(&packet);
                    // Counts the whole frame, frame[1] plus the two CRC bytes, in the first count
                    // of the stats.
                    if (!Globals.Stat_Add_Bytes(PC_Acc_Bytes_Stat, (byte)(frame[1] + 2), 0))
                        throw new ApplicationException("RX_Stat_Class: failed updating performance counters.");
                    setState(Receiver_State_Enum.Done);
                    // An unrecognised type still completes the frame, so New_Packet can copy it.
                    return (sbyte)(new_packet_type == null ? BuildPacket_Enum.Unknown_Pkt_Type : BuildPacket_Enum.Done);
            }
            // Reached in the Done state, which requests zero bytes, so repeated BuildPacket calls
            // keep returning Done.
            return (sbyte)BuildPacket_Enum.Done;
        }

        /// <summary>After BuildPacket returned Done or Unknown_Pkt_Type: a new packet holding a copy of the frame.</summary>
        public unsafe SV_Packet_Class* New_Packet()
        {
            // Copies the whole buffer struct, so the result stays valid after the builder is reset
            // and refilled.
            SV_Packet_Class* packet = Globals.SV_Packet_Init((SV_Packet_Class*)Globals.@new((uint)sizeof(SV_Packet_Class)), (Packet_Data_Struct*)Globals.@new((uint)sizeof(Packet_Data_Struct)));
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
            // Points at the slot for the next requested bytes: offset 0 for the first byte, 1 for
            // the length byte, and starti_req while collecting the rest.
            Receiver_State_Enum state = receiverState;
            if (state == Receiver_State_Enum.TXBLOCK_CHR)
                return (sbyte*)buffer;
            if (state != Receiver_State_Enum.Length)
            {
                if (state != Receiver_State_Enum.Remaining_Packet)
                    return null;
                return (sbyte*)buffer + starti_req;
            }
            return (sbyte*)buffer + 1;
        }

        public unsafe sbyte* get_CRC_buffer()
        {
            byte length = ((byte*)buffer)[1];
            // The byte wraparound accepts only lengths 2 to 50; for example, length 1 gives 255
            // and length 0 gives 254, and both return null.
            if ((byte)(length - 2) <= 48)
                return (sbyte*)buffer + length;
            return null;
        }

        public unsafe void set_CRC_buffer(sbyte* _CRC_buffer)
        {
            byte length = ((byte*)buffer)[1];
            if ((byte)(length - 2) <= 48)
                Globals.memcpy_s((byte*)buffer + length, 2U, _CRC_buffer, 2U);
        }

        /// <summary>Change the state in a uniform manner.</summary>
        protected unsafe void setState(Receiver_State_Enum state)
        {
            switch (state)
            {
                case Receiver_State_Enum.TXBLOCK_CHR:
                    starti_req = 0;
                    byte_count_req = 1;
                    break;
                case Receiver_State_Enum.Length:
                    byte_count_req = 1;
                    break;
                case Receiver_State_Enum.Remaining_Packet:
                    // starti_req is 2 here, so for a length of 10 this requests 10 - 2 + 2 = 10
                    // more bytes, ending the frame at 12 bytes including the CRC.
                    byte_count_req = (sbyte)(((byte*)buffer)[1] - starti_req + 2);
                    break;
                case Receiver_State_Enum.Done:
                    byte_count_req = 0;
                    break;
            }
            receiverState = state;
        }

        /// <summary>reject, for the first count bytes.</summary>
        protected unsafe void reject(byte count)
        {
            // Rejected bytes go to the noise log and the second stats count, and the frame
            // restarts from its first byte.
            Globals.Noise_Add(noise_obj, (byte*)buffer, count);
            if (!Globals.Stat_Add_Bytes(PC_Acc_Bytes_Stat, 0, count))
                throw new ApplicationException("RX_Stat_Class: failed updating performance counters.");
            setState(Receiver_State_Enum.TXBLOCK_CHR);
        }

        /// <summary>Search for the next possible TXBLOCK_CHR in the range.
        /// Return 0 if none found.</summary>
        protected unsafe byte find_next_TXBLOCK_CHAR(byte count)
        {
            // Starts at 1 because index 0 is the byte 245 that has just failed.
            byte i = 1;
            while (i < count)
            {
                if (((byte*)buffer)[i] == 245)
                    return i;
                i++;
            }
            return 0;
        }

        /// <summary>Static functions
        /// </summary>
        public static unsafe ISV_Message convert_to_message(string Line)
        {
            SV_Packet_Class* packet = Globals.Packet_From_CSV_Line(Line);
            if (packet != null)
            {
                Type type = SV_Message.Get_PM_Type(packet);
                if (type == null)
                    return null;
                else
                    return SV_Message.allocate_SV_Message(type, packet);
            }
            else
                return null;
        }

        private unsafe void release_native()
        {
            if (noise_obj != null)
            {
                Globals.Noise_Clear(noise_obj);
                Globals.delete(noise_obj);
            }
            Globals.delete(PC_Acc_Bytes_Stat);
            Globals.delete(buffer);
            if (CRC_obj == null)
                return;
            Globals.delete(CRC_obj);
        }

        public void ClearState()
        {
            setState(Receiver_State_Enum.TXBLOCK_CHR);
        }

        public unsafe BuildPacket_Enum BuildPacket(byte available_byte_count)
        {
            // A zero count only refreshes the running stats.
            if (available_byte_count == 0)
            {
                if (PC_Acc_Bytes_Stat->update_Running_Stats())
                    return BuildPacket_Enum.Building;
                throw new ApplicationException("RX_Stat_Class: failed updating performance counters.");
            }
            sbyte result;
            while (true)
            {
                // A partial delivery lowers the request and advances the write offset, so the next
                // getBuffer call points past the bytes already written.
                if (available_byte_count < byte_count_req)
                {
                    byte_count_req = (sbyte)(byte_count_req - available_byte_count);
                    starti_req = (sbyte)(starti_req + available_byte_count);
                    result = 0;
                    break;
                }
                available_byte_count = (byte)(available_byte_count - byte_count_req);
                starti_req = (sbyte)(starti_req + byte_count_req);
                // CheckPacket may change state, which sets a new byte_count_req for the next pass
                // through the loop.
                result = CheckPacket();
                if (result == -1)
                {
                    result = 0;
                    sbyte received = starti_req;
                    // Resynchronises at a later byte 245. For example, with 245, 245 in the
                    // buffer, the length 245 fails, next_start is 1, byte 0 is rejected, and the
                    // second 245 is moved to offset 0 and parsed again as the first byte of a new
                    // frame.
                    byte next_start = find_next_TXBLOCK_CHAR((byte)received);
                    if (next_start != 0)
                    {
                        // Only the moved bytes are parsed again; any bytes left in
                        // available_byte_count are dropped.
                        available_byte_count = (byte)(received - next_start);
                        reject(next_start);
                        Globals.memmove_s(buffer, (byte)sizeof(Packet_Data_Struct), (byte*)buffer + next_start, available_byte_count);
                    }
                    else
                        reject((byte)received);
                }
                // Bytes after a completed frame stay unparsed until the state is reset.
                if (available_byte_count == 0 || receiverState == Receiver_State_Enum.Done)
                    break;
            }
            return (BuildPacket_Enum)result;
        }

        public void reject()
        {
            // Treats every byte received for the current frame as noise.
            reject((byte)starti_req);
        }

        protected virtual void Dispose(bool disposing)
        {
            // Native memory is released only on an explicit Dispose.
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
