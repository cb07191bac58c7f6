// The valve network stand-in (stubs/ValveNetwork) against the program's own COM classes, and
// Valve_Network, which starts the stand-in for any test.
using System;
using System.Diagnostics;
using System.IO;
using System.Threading;
using System.Threading.Tasks;
using SellaLia;
using ValveNetwork;
using Xunit;

// socat's linked pty pair (the PC side at pc_port) and the stand-in on the other side, started with
// arguments (valve IDs and options, see stubs/ValveNetwork/Program.cs); Dispose kills both.
public class Valve_Network : IDisposable
{
    readonly Process socat;
    public readonly Process valves;

    public Valve_Network(string pc_port, string arguments)
    {
        string valve_port = pc_port + "_valves";
        socat = Process.Start("socat", "pty,raw,echo=0,link=" + pc_port + " pty,raw,echo=0,link=" + valve_port);
        for (int i = 0; i < 200 && !(File.Exists(pc_port) && File.Exists(valve_port)); i++)
            Thread.Sleep(10);
        ManualResetEvent ready = new ManualResetEvent(false);
        valves = new Process { StartInfo = new ProcessStartInfo("mono", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ValveNetwork.exe") + " " + valve_port + " " + arguments)
            { UseShellExecute = false, RedirectStandardOutput = true } };
        valves.OutputDataReceived += (sender, line) => { if (line.Data != null && line.Data.EndsWith("ready")) ready.Set(); };
        valves.Start();
        valves.BeginOutputReadLine();
        Assert.True(ready.WaitOne(20000), "the stand-in did not start");
    }

    public void Dispose()
    {
        valves.Kill();
        socat.Kill();
    }
}

public class ValveNetworkTests
{
    static Finished_Reason_Enum Run_To_Finish(COM_485_Class com_485, ITX_Scheduler_Item item)
    {
        TaskCompletionSource<Finished_Reason_Enum> finished = new TaskCompletionSource<Finished_Reason_Enum>();
        new TXSI_Watcher_Class(item).Finished += (watched, reason) => finished.TrySetResult(reason);
        com_485.TX_Scheduler.Schedule_Item(item);
        Assert.True(finished.Task.Wait(10000), "not finished");
        return finished.Task.Result;
    }

    [Fact]
    public void The_ping_finds_two_valves_and_the_download_reads_the_NVM_they_hold()
    {
        string pc_port = "/tmp/ValveNetworkTests_" + Guid.NewGuid().ToString("N");
        using (new Valve_Network(pc_port, "10 12"))
        {
            COM_Resource com = new COM_Resource();
            string error = "";
            Assert.True(com.OpenComPort(pc_port, ref error), error);
            COM_485_Class com_485 = new COM_485_Class(com);
            com_485.Start();
            try
            {
                Assert.Equal(Finished_Reason_Enum.Completed, Run_To_Finish(com_485, new TX_Sched_Item_Ping_Class()));
                Assert.Equal(2u, com.Device_Found_Count());
                foreach (ID_types_e id in new[] { ID_types_e.Sensor_1, ID_types_e.Sensor_3 })
                {
                    Assert.True(com[id]);
                    // as the valve window does: the format first, then the list of that format
                    UWord_Datum version = NVM_List.EEPROM_Format();
                    Assert.Equal(Finished_Reason_Enum.Completed, Run_To_Finish(com_485, new TX_Sched_Item_Download_to_Datum_Array_Class(id, new Datum_Convert_Interface[] { version })));
                    NVM_List nvm = NVM_List.Allocate(version.Last_Value);
                    Assert.Equal(Finished_Reason_Enum.Completed, Run_To_Finish(com_485, new TX_Sched_Item_Download_to_Datum_Array_Class(id, nvm.NVM_Datum_Array)));
                    byte[] image = new byte[256];
                    foreach (Datum_Convert_Interface datum in nvm.NVM_Datum_Array)
                        datum.ToBytes(image, datum.Address);
                    Assert.Equal(new Simulated_Valve_Class(id, 16060).Image, image);
                }
            }
            finally
            {
                com_485.Dispose();
            }
        }
    }
}
