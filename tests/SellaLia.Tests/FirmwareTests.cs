/*
 * Drives the firmware loader dialog end to end against a simulated valve: a WinForms timer plays
 * the user while ShowDialog runs, choosing the hex file, clicking Ok and dismissing message boxes.
 * A hex file with a bad record checksum is refused without touching the bus. A good one is loaded,
 * the COM port is reopened, and the valve's answer after the load is seen.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using ds30Loader;
using SellaLia;
using Xunit;

public class FirmwareTests
{
    // Sees the valve's answers to the wait after the load.
    private class Watched_Loader : Firmware_Loader
    {
        public ID_types_e seen = ID_types_e.Undefined;

        public Watched_Loader(string dir, MethodInvoker ignore_485) : base(dir, ignore_485, null)
        {
            // Records the sender of each answer to the after-load wait; the last answer wins.
            TX_WaitOnController.Rx += (item, message) => seen = message.Sender_ID;
        }
    }

    private static IEnumerable<Control> All(Control control)
    {
        // Depth-first: each child, followed by all of its descendants.
        return control.Controls.Cast<Control>().SelectMany(child => new[] { child }.Concat(All(child)));
    }

    // As the program does: the device and the port handed over, then the user chooses the file, closes
    // a message box and clicks Ok when the button offers it. Gives the message box's title.
    private static DialogResult Load(Firmware_Loader loader, COM_485_Class com_485, string hex, out string message)
    {
        loader.set_device(ID_types_e.Sensor_1);
        loader.COM_485 = com_485;
        string box = null;
        bool chosen = false, ok = false;
        // A WinForms timer ticks on the UI thread inside ShowDialog's modal loop, so it can click
        // the dialog's buttons; after 20 s it aborts the dialog.
        System.Windows.Forms.Timer user = new System.Windows.Forms.Timer { Interval = 100 };
        DateTime give_up = DateTime.Now.AddSeconds(20);
        user.Tick += (sender, e) =>
        {
            if (DateTime.Now > give_up)
                loader.DialogResult = DialogResult.Abort;
            // Iterates over a copy of OpenForms, because a click can close a form while the loop
            // runs.
            foreach (Form form in Application.OpenForms.Cast<Form>().ToList())
            {
                Button button = All(form).OfType<Button>().FirstOrDefault(b => b.Text == "Open" || b.Text == "OK" || b.Text == "&Ok");
                if (form.Text == "Open Firmware file" && !chosen)
                {
                    chosen = true;
                    // The DropDown combo box is taken as the file name field of the open dialog,
                    // and chosen makes this happen only once.
                    All(form).OfType<ComboBox>().First(c => c.DropDownStyle == ComboBoxStyle.DropDown).Text = hex;
                    button.PerformClick();
                }
                else if (button != null && button.Text == "&Ok" && !ok)
                {
                    ok = true;
                    button.PerformClick();
                }
                else if (button != null && button.Text == "OK")
                {
                    box = form.Text;
                    button.PerformClick();
                }
            }
        };
        user.Start();
        DialogResult result = loader.ShowDialog();
        user.Dispose();
        message = box;
        return result;
    }

    [Fact]
    public void The_loader_refuses_a_bad_file_then_resets_the_valve_writes_the_file_and_sees_the_valve_again()
    {
        string pc_port = "/tmp/FirmwareTests_" + Guid.NewGuid().ToString("N"), hex = pc_port + ".hex", message;
        using (Valve_Network network = new Valve_Network(pc_port, "10"))
        {
            System.Collections.Concurrent.ConcurrentQueue<string> lines = new System.Collections.Concurrent.ConcurrentQueue<string>();
            network.valves.OutputDataReceived += (sender, line) => lines.Enqueue(line.Data);
            COM_Resource com = new COM_Resource();
            string error = "";
            Assert.True(com.OpenComPort(pc_port, ref error), error);
            COM_485_Class com_485 = new COM_485_Class(com);
            com_485.Start();
            // The status poll of an open valve window; its first answer warms Mono up: the reset's answer must come within 10 ms.
            ManualResetEvent warm = new ManualResetEvent(false);
            TX_Sched_Item_Send_Continuous_Class poll = new TX_Sched_Item_Send_Continuous_Class(new SV_Empty_Protocol_Message(ID_types_e.Sensor_1, (Protocol_Option_Bits_e)4));
            poll.Rx += (item, answer) => warm.Set();
            com_485.TX_Scheduler.Schedule_Item(poll);
            warm.WaitOne(10000);
            bool ignored = false;
            Watched_Loader loader = new Watched_Loader("/tmp", () => ignored = true);
            try
            {
                // In Intel HEX the checksum is the two's complement of the sum of the record's
                // bytes: 04+00+00+00+01+02+03+04 = 0x0E, which needs F2. F3 therefore makes the
                // file unparsable, and the loader cancels before calling ignore_485.
                File.WriteAllText(hex, ":0400000001020304F3\n:00000001FF\n");
                Assert.Equal(DialogResult.Cancel, Load(loader, com_485, hex, out message));
                Assert.Equal("Unable to parse file", message);
                Assert.False(ignored);

                // Valid records: four data bytes, an extended linear address, then 55 AA. The
                // valve reports 6 bytes summing to 1+2+3+4+0x55+0xAA = 265 = 0x0109.
                File.WriteAllText(hex, ":0400000001020304F2\n:020000040001F9\n:0200100055AAEF\n:00000001FF\n");
                Assert.Equal(DialogResult.OK, Load(loader, com_485, hex, out message));
                Assert.Null(message);
                Assert.True(ignored && loader.COM_Reopened && com.ComPort_Opened());
                Assert.Equal(ID_types_e.Sensor_1, loader.seen);
                Assert.True(SpinWait.SpinUntil(() => lines.Contains("10 bootloader: image of 6 bytes, sum 0x0109, back on the bus"), 5000));
            }
            finally
            {
                com_485.setShutdown();
                com_485.thread.Join();
                File.Delete(hex);
            }
        }
    }
}
