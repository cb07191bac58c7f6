// Valve_Network, which starts the valve network stand-in (stubs/ValveNetwork) for any test.
using System;
using System.Diagnostics;
using System.IO;
using System.Threading;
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
