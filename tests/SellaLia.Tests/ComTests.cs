// The COM thread over a linked pty pair (socat): a stand-in valve on the far end answers every frame
// addressed to it with a keep-alive, and notes the destination of every frame it hears.
using System;
using System.Collections.Concurrent;
using System.Diagnostics;
using System.IO;
using System.Threading;
using System.Threading.Tasks;
using SellaLia;
using Xunit;

/// <summary>
/// Each test gets its own socat pty pair, a running COM thread on the PC end and a valve thread on
/// the far end, and Dispose tears all three down. Valve is the only destination that answers and
/// Silent never does, so the tests count the frames heard to see sends and retries.
/// </summary>
public unsafe class ComTests : IDisposable
{
    const ID_types_e Valve = ID_types_e.Sensor_2, Silent = ID_types_e.Aux_ECU_1;
    /// <summary>
    /// A fresh GUID per instance keeps the pty links of separate test instances apart; valve_port
    /// is the same path with "_pc_" turned into "_valve_".
    /// </summary>
    readonly string pc_port = "/tmp/ComTests_pc_" + Guid.NewGuid().ToString("N"), valve_port;
    readonly Process socat;
    readonly COM_485_Class com_485;
    readonly Thread valve;
    readonly void* valve_handle;    // opened before the PC side starts talking
    readonly ConcurrentQueue<ID_types_e> heard = new ConcurrentQueue<ID_types_e>();
    volatile bool stop;

    public ComTests()
    {
        valve_port = pc_port.Replace("_pc_", "_valve_");
        socat = Process.Start("socat", "pty,raw,echo=0,link=" + pc_port + " pty,raw,echo=0,link=" + valve_port);
        // socat creates the links asynchronously, so this polls up to 200 times, 10 ms apart
        // (about 2 s at most), until both links exist; past that it goes on regardless.
        for (int i = 0; i < 200 && !(File.Exists(pc_port) && File.Exists(valve_port)); i++)
            Thread.Sleep(10);
        valve_handle = Common.CreateFile(valve_port);
        COM_Resource com = new COM_Resource();
        string error = "";
        Assert.True(com.OpenComPort(pc_port, ref error), error);
        com_485 = new COM_485_Class(com);
        valve = new Thread(Valve_Body);
        valve.Start();
        com_485.Start();
    }

    void Valve_Body()
    {
        // The 20 ms read timeout brings the loop back to check stop, so Dispose's 2 s join can end
        // this thread.
        _COMMTIMEOUTS timeouts = new _COMMTIMEOUTS { ReadTotalTimeoutConstant = 20 };
        Common.SetCommTimeouts(valve_handle, &timeouts);
        Packet_Builder_Class builder = new Packet_Builder_Class();
        uint count;
        while (!stop)
        {
            Common.ReadFile(valve_handle, builder.getBuffer(), builder.getBytes_requested(), &count);
            // Any result other than Building is taken as a finished frame; the packet is taken and
            // the builder cleared before the next read.
            if (builder.BuildPacket((byte)count) == BuildPacket_Enum.Building)
                continue;
            SV_Packet_Class* packet = builder.New_Packet();
            ISV_Message request = SV_Message.allocate_SV_Message(SV_Message.Get_PM_Type(packet), packet);
            builder.ClearState();
            // Every frame is recorded, whether it is answered or not, so the tests can count sends
            // and retries.
            heard.Enqueue(request.Next_ID);
            if (request.Next_ID != Valve)
                continue;
            SV_Keep_Alive_Message answer = new SV_Keep_Alive_Message(ID_types_e.Diagnostic_Computer, Protocol_Option_Bits_e.None);
            answer.Sender_ID = Valve;
            answer.setAsTransmitted();
            byte* frame = (byte*)answer.Packet->data;
            // The write length is the frame's second byte plus two.
            Common.WriteFile(valve_handle, frame, frame[1] + 2u, &count);
        }
        Common.CloseHandle(valve_handle);
    }

    // Schedules the item and waits for its watcher to report it finished.
    Finished_Reason_Enum Run_To_Finish(ITX_Scheduler_Item item)
    {
        // TrySetResult keeps a second Finished report from throwing, and the watcher is hooked
        // before scheduling so that an early finish is not missed.
        TaskCompletionSource<Finished_Reason_Enum> finished = new TaskCompletionSource<Finished_Reason_Enum>();
        TXSI_Watcher_Class watcher = new TXSI_Watcher_Class(item);
        watcher.Finished += (watched, reason) => finished.TrySetResult(reason);
        com_485.TX_Scheduler.Schedule_Item(item);
        // Fails after 5 s; Result is read only once the task has completed.
        Assert.True(finished.Task.Wait(5000), "not finished"); 
        return finished.Task.Result;
    }

    static SV_Keep_Alive_Message To(ID_types_e destination)
    {
        return new SV_Keep_Alive_Message(destination, Protocol_Option_Bits_e.None);
    }

    public void Dispose()
    {
        // A test may already have shut the thread down, as the closing test does, so shutdown and
        // join run only while it still runs. stop is set afterwards, so the valve keeps answering
        // until the PC side is gone.
        if (com_485.IsRunning)
        {
            com_485.setShutdown();
            com_485.thread.Join(2000);
        }
        stop = true;
        valve.Join(2000);
        socat.Kill();
    }

    [Fact]
    public void Ping_finds_the_valve_that_answers()
    {
        ConcurrentQueue<ID_types_e> found = new ConcurrentQueue<ID_types_e>();
        com_485.COM.Device_Found_Handler = (id, is_found) => found.Enqueue(id);

        Assert.Equal(Finished_Reason_Enum.Completed, Run_To_Finish(new TX_Sched_Item_Ping_Class()));
        Assert.Equal(Valve, Assert.Single(found));
        // The ping addresses these four IDs in this order and only Sensor_2, the Valve, answers,
        // so it is the single device reported found.
        Assert.Equal("Sensor_1,Sensor_2,Sensor_3,Sensor_4", string.Join(",", heard));

        // disposing while the receive thread is suspended ends the thread
        com_485.Suspend_COM_Receive();
        Assert.True(Task.Run(() => com_485.Dispose()).Wait(5000), "Dispose hung");
    }

    [Fact]
    public void Unanswered_items_are_sent_again_then_time_out()
    {
        int timeouts = 0;
        com_485.COM.Expected_Rx_Timeout_Event += sent => timeouts++;

        // a send-once item retries once, a continuous one three times
        Assert.Equal(Finished_Reason_Enum.Timeout, Run_To_Finish(new TX_Sched_Item_Send_Once_Class(To(Silent))));
        // The send-once item gives 2 frames, the send and its one retry, and the continuous item
        // adds 4 more, 6 in all. Each unanswered frame raises one timeout event, hence 6 timeouts.
        Assert.Equal(2, heard.Count);
        Assert.Equal(Finished_Reason_Enum.Timeout, Run_To_Finish(new TX_Sched_Item_Send_Continuous_Class(To(Silent))));
        Assert.Equal(6, heard.Count);
        Assert.Equal(6, timeouts);
    }

    [Fact]
    public void Answered_items_finish_and_shutdown_closes_the_port()
    {
        double accepted_bytes = -1;
        double[] on_time = null;
        com_485.COM.PC_Accepted_Bytes_Event += percent => accepted_bytes = percent;
        com_485.COM.PC_RX_OnTime_Event += percentages => on_time = percentages;
        // Ignore is set, so this item to Silent must never reach the wire; the DoesNotContain
        // below checks that.
        TX_Sched_Item_Send_Once_Class hidden = new TX_Sched_Item_Send_Once_Class(To(Silent)) { Ignore = true };
        com_485.TX_Scheduler.Schedule_Item(hidden);
        Assert.Equal(Finished_Reason_Enum.Completed, Run_To_Finish(new TX_Sched_Item_Send_Once_Class(To(Valve))));

        // the continuous item keeps polling until its owner removes it
        TX_Sched_Item_Send_Continuous_Class poll = new TX_Sched_Item_Send_Continuous_Class(To(Valve));
        int answers = 0;
        // The third answer sets Remove, which ends the continuous item as Completed rather than
        // Timeout.
        poll.Rx += (item, answer) => { if (++answers == 3) poll.Remove = true; };
        Assert.Equal(Finished_Reason_Enum.Completed, Run_To_Finish(poll));
        Assert.Equal(3, answers);
        Assert.DoesNotContain(Silent, heard);
        // The on-time event arrives asynchronously, hence the 2 s spin; it carries one percentage
        // per device ID, 14 as in the found arrays.
        Assert.True(SpinWait.SpinUntil(() => on_time != null, 2000));
        Assert.Equal(14, on_time.Length);
        Assert.Equal(100.0, accepted_bytes);

        // a watcher of two finished items starts over on reset
        var two = new[] { new TX_Sched_Item_Send_Once_Class(To(Valve)), new TX_Sched_Item_Send_Once_Class(To(Valve)) };
        TXSI_Watcher_Class watcher = new TXSI_Watcher_Class(two);
        foreach (var item in two) com_485.TX_Scheduler.Schedule_Item(item);
        Assert.True(SpinWait.SpinUntil(() => watcher.IsCompleted(two[0]) && watcher.IsCompleted(two[1]), 2000));
        watcher.reset();
        Assert.False(watcher.IsCompleted(two[0]) || watcher.IsCompleted(two[1]));

        // closing finishes what is still scheduled
        TX_Sched_Item_Send_Continuous_Class left = new TX_Sched_Item_Send_Continuous_Class(To(Silent));
        Finished_Reason_Enum left_reason = Finished_Reason_Enum.Completed;
        left.Finished += (item, reason) => left_reason = reason;
        COM_Close_Reason_Enum closing = COM_Close_Reason_Enum.None;
        com_485.COM_Closing += (reason, error) => closing = reason;
        com_485.TX_Scheduler.Schedule_Item(left);
        com_485.setShutdown();
        Assert.True(com_485.thread.Join(2000));
        // An item still scheduled at shutdown finishes with COM_Close, the close reason is
        // Terminated and the port ends closed; the second Dispose must not throw.
        Assert.Equal(COM_Close_Reason_Enum.Terminated, closing);
        Assert.Equal(Finished_Reason_Enum.COM_Close, left_reason);
        Assert.False(com_485.COM.ComPort_Opened());
        com_485.COM.Dispose();
        com_485.COM.Dispose();
    }
}
