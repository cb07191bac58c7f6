/*
 * Checks that messages survive the trip to wire bytes and back through a byte-stream receiver, and
 * drives the data-array schedule items against an in-memory valve image. Bytes copies a frame out
 * of a message, Feed hands a stream to a Packet_Builder_Class in the sizes it asks for, and
 * Received turns the finished frame into a message. Received clears the builder, so it must follow
 * each completed Feed before the same builder takes another frame. Answer and Exchange play the
 * valve's side of data requests. Each test builds its own builder, so no state is shared between
 * tests.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using SellaLia;
using Xunit;

public unsafe class PacketTests
{
    const ID_types_e Valve = ID_types_e.LRear_Axle_Valve;

    static byte[] Bytes(ISV_Message message)
    {
        // The packet field is dereferenced twice to reach the frame. Frame byte 1 holds a length
        // that leaves out the first two bytes, so a length byte of 0x0A (10) gives a 12-byte
        // array, as in the CSV line checked later.
        byte* frame = *(byte**)message.Packet;
        var bytes = new byte[frame[1] + 2];
        Marshal.Copy((IntPtr)frame, bytes, 0, bytes.Length);
        return bytes;
    }

    // A receiver: reads what the builder asks for, a piece at a time, until a frame is finished.
    static BuildPacket_Enum Feed(Packet_Builder_Class builder, byte[] stream)
    {
        var result = BuildPacket_Enum.Building;
        // The loop stops as soon as the builder reports anything but Building, so bytes after a
        // finished or flagged frame are left unread.
        for (int at = 0; at < stream.Length && result == BuildPacket_Enum.Building; )
        {
            // The count is clamped to what remains, and BuildPacket is told how many bytes were
            // really written, so a short stream passes a partial count.
            int n = Math.Min(builder.getBytes_requested(), stream.Length - at);
            Marshal.Copy(stream, at, (IntPtr)builder.getBuffer(), n);
            at += n;
            result = builder.BuildPacket((byte)n);
        }
        return result;
    }

    static ISV_Message Received(Packet_Builder_Class builder)
    {
        SV_Packet_Class* packet = builder.New_Packet();
        // The message class is chosen from the packet's own type, and setAsReceived gets the CRC
        // bytes the builder kept. ClearState comes last so the builder can start the next frame.
        ISV_Message message = SV_Message.allocate_SV_Message(SV_Message.Get_PM_Type(packet), packet);
        message.setAsReceived((byte*)builder.get_CRC_buffer());
        builder.ClearState();
        return message;
    }

    static SV_Process_Packet_Message Process_Packet(ID_types_e sender)
    {
        // The packet and its data block are allocated and initialised together. The raw values
        // below are the ones the round-trip test decodes: -125 reads back as -12.5 and 13800 reads
        // back as 13.8 volts.
        var pp = new SV_Process_Packet_Message(Globals.SV_Packet_Init((SV_Packet_Class*)Globals.@new((uint)sizeof(SV_Packet_Class)), (Packet_Data_Struct*)Globals.@new((uint)sizeof(Packet_Data_Struct))))
        { Format = Format_ID_e.Process_Packet_Message, MLength = 36, Sender_ID = sender, Next_ID = ID_types_e.Diagnostic_Computer };
        pp.Process_Data->System_Status = 0x8C;
        pp.Process_Data->Fault_Codes = 0x0005;
        pp.Process_Data->Lever_Angle = -125;
        pp.Process_Data->Valve_Voltage = 13800;
        pp.Process_Data->Control_Flags = 0x0A00;
        return pp;
    }

    // What a valve answers to a data request: a DR echoing the descriptor, with its image's bytes (stored first on a write).
    static SV_Data_Response_Message Answer(SV_Data_Message request, byte[] image)
    {
        // The answer claims to come from the request's target and echoes its type, address and
        // count, which is what a data request's Response_Filter accepts.
        var answer = new SV_Data_Response_Message(ID_types_e.Diagnostic_Computer, Protocol_Option_Bits_e.None)
        { Sender_ID = request.Next_ID, Data_Type = request.Data_Type, Address = request.Address, Data_Count = request.Data_Count };
        for (byte i = 0; i < request.Data_Count; i++)
        {
            // On a write, the byte from the request is stored in the image before it is echoed, so
            // the answer carries the new value. A read echoes the image unchanged.
            if (request is SV_Request_Data_Write_Message)
                image[request.Address + i] = request.FromPacket<byte>(i);
            answer.ToPacket(image[request.Address + i], i);
        }
        return answer;
    }

    // Runs a data item against a valve image; returns (address, byte count) of each request.
    static List<Tuple<uint, byte>> Exchange(TX_Sched_Item_Download_to_Datum_Array_Class item, byte[] image)
    {
        var requests = new List<Tuple<uint, byte>>();
        // Each Run yields the next request and each answer is fed back, until the item sets
        // Remove. For example, 17 words at 100..132 give two requests.
        while (!item.Remove)
        {
            var request = (SV_Data_Message)item.Run();
            requests.Add(Tuple.Create(request.Address, request.Data_Count));
            item.Rx_Expected_Event(Answer(request, image));
        }
        return requests;
    }

    [Fact]
    public void A_sent_message_comes_back_from_its_bytes_as_the_same_message()
    {
        var command = new SV_Command_Message(Valve, Protocol_Option_Bits_e.Single_Step, cmnd_type_e.MODE) { Seq = 3 };
        command.Set_Targets(new[] { Valve, ID_types_e.RRear_Axle_Valve });
        command.command_mode.mode = System_Status_e.high;
        var write = new SV_Request_Data_Write_Message(Valve, Protocol_Option_Bits_e.Immediate_Response) { Address = 130, Data_Count = 2 };
        write.ToPacket<ushort>(0xBEEF, 0);
        var builder = new Packet_Builder_Class();
        var received = new List<ISV_Message>();

        // All three messages pass through one builder, which works only because Received clears it
        // after each frame.
        foreach (ISV_Message sent in new ISV_Message[] { command, write, Process_Packet(Valve) })
        {
            sent.setAsTransmitted();
            Assert.Equal(BuildPacket_Enum.Done, Feed(builder, Bytes(sent)));
            received.Add(Received(builder));
            Assert.IsType(sent.GetType(), received[received.Count - 1]);
            // Comparing bytes checks the whole frame, including the CRC that was rebuilt on the
            // received side.
            Assert.Equal(Bytes(sent), Bytes(received[received.Count - 1]));
        }
        var mode = (SV_Command_Message)received[0];
        Assert.Equal(new byte[] { 0x30, 0, 0, 12 }, Bytes(mode).Skip(5).Take(4));
        Assert.Equal(System_Status_e.high, mode.command_mode.mode);
        Assert.True(mode.Sender_ID == ID_types_e.Diagnostic_Computer && mode.Next_ID == Valve && mode.Seq == 3);
        Assert.Equal(Protocol_Option_Bits_e.Single_Step, mode.Protocol_Option_bits);
        Assert.Equal(0xBEEF, ((SV_Data_Message)received[1]).FromPacket<ushort>(0));
        var pp = (SV_Process_Packet_Message)received[2];
        Assert.True(pp.Current_Mode.Status == System_Status_e.high && pp.Current_Mode.Mode_Override == Mode_Ovrrd_Stat_e.RS485);
        // Fault codes 0x0005 set bits 0 and 2. Control flags 0x0A00 set bits 11 and 9, which read
        // as engine_running and raise_input.
        Assert.True(pp.Fault_Codes.is_set((Faultcodes_Enum)2) && pp.Control_Flags.engine_running && pp.Control_Flags.raise_input);
        Assert.Equal(-12.5f, pp.Lever_Angle);
        Assert.Equal(13.8, pp.Valve_Voltage.Voltage, 3);
    }

    [Fact]
    public void Noise_and_a_frame_with_a_bad_CRC_are_rejected_and_counted()
    {
        var ping = new SV_Ping_Message(Valve, Protocol_Option_Bits_e.None);
        ping.setAsTransmitted();
        byte[] good = Bytes(ping), bad = Bytes(ping);
        // Only the last byte is changed, so the frame keeps its shape and only its CRC check
        // fails.
        bad[bad.Length - 1] ^= 0x55;
        var stream = new List<byte> { 0x00, 0x13, 0xF5, 0x60 };   // noise, and a start byte with a length out of range
        stream.AddRange(bad);
        stream.AddRange(good);
        var builder = new Packet_Builder_Class();

        Assert.Equal(BuildPacket_Enum.Done, Feed(builder, stream.ToArray()));
        Assert.IsType<SV_Keep_Alive_Message>(Received(builder));
        // Every byte of the rejected frame is counted as noise, along with the four leading bytes.
        Assert.Equal(4 + bad.Length, builder.noise_obj->count);
        // After Received has cleared the builder, a call with no new bytes stays in Building.
        Assert.Equal(BuildPacket_Enum.Building, builder.BuildPacket(0));
        // The statistic is the share of accepted bytes in percent: the good frame's length × 100 /
        // all bytes fed.
        Assert.Equal(good.Length * 100.0 / stream.Count, *builder.PC_Acc_Bytes_Stat, 6);
        // a frame cut short after its length byte: the frame inside what was read for it is still built
        Assert.Equal(BuildPacket_Enum.Done, Feed(builder, new byte[] { 0xF5, good[1] }.Concat(good).ToArray()));
        Assert.IsType<SV_Keep_Alive_Message>(Received(builder));

        builder.setIgnore_CRC(true);
        // With CRC checking turned off, the corrupted frame is accepted as Done.
        Assert.Equal(BuildPacket_Enum.Done, Feed(builder, bad));
    }

    [Fact]
    public void A_frame_of_an_unknown_kind_is_built_but_flagged()
    {
        var unknown = new SV_Unconverted_Message(Valve, Protocol_Option_Bits_e.None);
        unknown.setAsTransmitted();
        var builder = new Packet_Builder_Class();
        // An unknown frame type still completes, but Feed returns Unknown_Pkt_Type instead of
        // Done, and a message can still be taken from it.
        Assert.Equal(BuildPacket_Enum.Unknown_Pkt_Type, Feed(builder, Bytes(unknown)));
        Assert.IsType<SV_Unconverted_Message>(Received(builder));
    }

    [Fact]
    public void A_logged_packet_line_turns_back_into_the_message()
    {
        var command = new SV_Command_Message(Valve, Protocol_Option_Bits_e.Immediate_Response, cmnd_type_e.MODE);
        command.command_mode.mode = System_Status_e.low;
        command.setAsTransmitted();
        string line = command.ToCSV();

        // The CSV row holds a time stamp, message tag, sender, target, some numeric fields and the
        // frame in hex. The last two hex bytes are CRC and are matched as wildcards.
        Assert.Matches(@"^\d\d:\d\d:\d\d\d,CMD,Diagnostic_Computer,LRear_Axle_Valve,0,1,5,F5 0A 40 E4 01 00 00 00 08 00 \w\w \w\w,,0,0,8$", line);
        ISV_Message back = Packet_Builder_Class.convert_to_message(line);
        Assert.IsType<SV_Command_Message>(back);
        // Matching ToCSV output shows the parsed message keeps the time stamp and every field of
        // the row.
        Assert.Equal(line, back.ToCSV());
        // A row without a parsable hex frame yields null rather than a message.
        Assert.Null(Packet_Builder_Class.convert_to_message("12:00:000,CMD,not a packet"));
    }

    [Fact]
    public void The_status_poll_takes_only_a_process_packet_from_its_valve_and_a_data_request_only_a_data_response()
    {
        var poll = new SV_Empty_Protocol_Message(Valve, Protocol_Option_Bits_e.Send_All_Ready);
        var ping = new SV_Ping_Message(Valve, Protocol_Option_Bits_e.None);
        var keep_alive = new SV_Keep_Alive_Message(ID_types_e.Diagnostic_Computer, Protocol_Option_Bits_e.None) { Sender_ID = Valve };

        Assert.True(poll.Response_Filter(Process_Packet(Valve)));
        // The poll rejects a process packet from a different valve and any other message kind,
        // while a ping accepts a keep-alive.
        Assert.False(poll.Response_Filter(Process_Packet(ID_types_e.RRear_Axle_Valve)));
        Assert.False(poll.Response_Filter(keep_alive));
        Assert.True(ping.Response_Filter(keep_alive));
        var read = new SV_Request_Data_Read_Message(Valve, Protocol_Option_Bits_e.Immediate_Response);
        Assert.False(read.Response_Filter(keep_alive));
        Assert.True(read.Response_Filter(Answer(read, new byte[256])));
    }

    [Fact]
    public void A_datum_array_is_read_and_written_in_requests_of_at_most_32_bytes()
    {
        var image = new byte[256];
        for (int i = 0; i < image.Length; i++) image[i] = (byte)i;
        var words = new UWord_Datum[17];
        for (int i = 0; i < words.Length; i++) words[i] = new UWord_Datum("W" + i, (ushort)(100 + 2 * i));

        var download = new TX_Sched_Item_Download_to_Datum_Array_Class(Valve, words);
        // The 17 words at 100, 102 … 132 cover 34 contiguous bytes, split into one 32-byte request
        // at 100 and one 2-byte request at 132.
        Assert.Equal(new[] { Tuple.Create(100u, (byte)32), Tuple.Create(132u, (byte)2) }, Exchange(download, image));
        // The image holds i at index i, so bytes 100 and 101 (0x64, 0x65) read as 0x6564: the low
        // byte comes first.
        Assert.Equal(0x6564, words[0].Last_Value);
        Assert.Equal(0x8584, words[16].Last_Value);

        foreach (var word in words) word.Next_Value = 7;
        var upload = new TX_Sched_Item_Upload_Datum_Array_Class(Valve, words);
        Assert.Equal(2, Exchange(upload, image).Count);
        // Each written word lands as 7 then 0 in the image, low byte first.
        Assert.Equal(new byte[] { 7, 0, 7, 0 }, new ArraySegment<byte>(image, 130, 4));
        // Last_Value is taken from the echoed data in the answer.
        Assert.Equal(7, words[16].Last_Value);
        Assert.Equal(Datumx_Error_Enum.None, upload.Extended_Request_Error);
    }

    [Fact]
    public void An_upload_skips_read_only_and_disabled_datums_splits_at_gaps_and_reports_a_wrong_read_back()
    {
        var datums = new UWord_Datum[] { new UWord_Datum("A", (ushort)10), new UWord_Datum("B", (ushort)12, true),
            new UWord_Datum("C", (ushort)14), new UWord_Datum("D", (ushort)16), new UWord_Datum("E", (ushort)20) };
        var upload = new TX_Sched_Item_Upload_Datum_Array_Class(Valve, datums, new[] { true, true, true, false, true });
        // B (built with true) and D (masked false) are left out. That leaves gaps at 12 and 16–18,
        // so A, C and E each get their own request.
        Assert.Equal(new[] { Tuple.Create(10u, (byte)2), Tuple.Create(14u, (byte)2), Tuple.Create(20u, (byte)2) }, Exchange(upload, new byte[256]));

        datums[0].Next_Value = 5;
        var wrong = new TX_Sched_Item_Upload_Datum_Array_Class(Valve, datums);
        var request = (SV_Data_Message)wrong.Run();
        var answer = Answer(request, new byte[256]);
        // The echoed word is overwritten with 4, so the read-back no longer matches the 5 that was
        // sent.
        answer.ToPacket<ushort>(4, 0);
        wrong.Rx_Expected_Event(answer);
        Assert.Equal(Datumx_Error_Enum.Wrong_Values_Received, wrong.Extended_Request_Error);
        Assert.True(wrong.Remove);
        // A wrong read-back ends the item with an error and leaves Last_Value at its old 0.
        Assert.Equal(0, datums[0].Last_Value);
    }
}
