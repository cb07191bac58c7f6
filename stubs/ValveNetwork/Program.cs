// ValveNetwork: a DEVICE STAND-IN, not part of QuaveVik Setup. It plays a few smart valves on the far
// end of a pseudo-terminal so that every job of the program can be run without an RS-485 network.
//
//   socat pty,raw,echo=0,link=/dev/ttyUSB90 pty,raw,echo=0,link=/tmp/ttyQV_valves &
//   mono stubs/ValveNetwork/bin/ValveNetwork.exe /tmp/ttyQV_valves [ID ...] [-16056 ID] [-fault ID:MASK]
//
// (stubs/start-valves.sh does both.) IDs are valve IDs 0..13, 10 and 11 when none are given (the
// program's first ping asks 10..13). -16056 ID gives that valve software part number 16056 (no
// recalibration or mode override); -fault ID:MASK makes that valve report fault codes MASK
// (bit n = Faultcodes_Enum n; decimal or 0x hex). "ready" on stdout once it listens.
//
// Frames are read and written with SellaLia's own packet builder and message classes. Only frames
// whose Next_ID is a simulated valve are answered, with Sender_ID = the valve and Next_ID = the PC,
// which hands the token back. Protocol messages (ping, status poll, the firmware loader's wait) get
// the valve's process packet, commands (MODE, EXIT_MODE, MOVE, REBOOT) a protocol message, data reads
// and writes a data response; after REBOOT the valve plays its bootloader (Simulated_Valve_Class).
// One line is printed per frame handled.
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using SellaLia;

namespace ValveNetwork
{
    // The stand-in's side of the pty, through the library's libc port calls.
    public unsafe class Port_Class
    {
        private void* handle;
        private _COMMTIMEOUTS timeouts;

        public Port_Class(string path)
        {
            handle = Common.CreateFile(path);
            if (handle == null)
                throw new IOException("Cannot open " + path);
        }

        // Reads at most count bytes, waiting up to timeout_ms for the first; returns how many came.
        public uint Read(void* buffer, uint count, int timeout_ms)
        {
            uint read = 0;
            timeouts.ReadTotalTimeoutConstant = (uint)timeout_ms;
            fixed (_COMMTIMEOUTS* t = &timeouts)
                Common.SetCommTimeouts(handle, t);
            // a signal (EINTR, 4) ends the wait early: nothing came
            if (Common.ReadFile(handle, buffer, count, &read) == 0 && Marshal.GetLastWin32Error() != 4)
                throw new IOException("The pty was closed");
            return read;
        }

        public int ReadByte(int timeout_ms)
        {
            byte b;
            return Read(&b, 1, timeout_ms) == 1 ? b : -1;
        }

        // count bytes, each within timeout_ms of the one before; null when they stop coming
        public byte[] Read_Bytes(int count, int timeout_ms)
        {
            byte[] bytes = new byte[count];
            for (int i = 0, b; i < count; i++)
            {
                if ((b = ReadByte(timeout_ms)) == -1)
                    return null;
                bytes[i] = (byte)b;
            }
            return bytes;
        }

        public void Write(byte* bytes, uint count)
        {
            uint written;
            Common.WriteFile(handle, bytes, count, &written);
        }

        public void Write(params byte[] bytes)
        {
            fixed (byte* b = bytes)
                Write(b, (uint)bytes.Length);
        }
    }

    public static unsafe class Program
    {
        public static int Main(string[] args)
        {
            if (args.Length == 0)
            {
                Console.WriteLine("usage: ValveNetwork.exe PTY [ID ...] [-16056 ID] [-fault ID:MASK]");
                return 1;
            }
            List<byte> ids = new List<byte>();
            byte sw16056 = 0xFF;
            Dictionary<byte, ushort> faults = new Dictionary<byte, ushort>();
            for (int i = 1; i < args.Length; i++)
            {
                if (args[i] == "-16056")
                    sw16056 = byte.Parse(args[++i]);
                else if (args[i] == "-fault")
                {
                    string[] fault = args[++i].Split(':');
                    faults[byte.Parse(fault[0])] = Convert.ToUInt16(fault[1], fault[1].StartsWith("0x") ? 16 : 10);
                }
                else
                    ids.Add(byte.Parse(args[i]));
            }
            if (ids.Count == 0)
                ids.AddRange(new byte[] { 10, 11 });

            Dictionary<ID_types_e, Simulated_Valve_Class> valves = new Dictionary<ID_types_e, Simulated_Valve_Class>();
            foreach (byte id in ids)
            {
                valves[(ID_types_e)id] = new Simulated_Valve_Class((ID_types_e)id, (ushort)(id == sw16056 ? 16056 : 16060));
                faults.TryGetValue(id, out valves[(ID_types_e)id].Fault_Codes);
            }
            // Warm up: the runtime compiles the command path on its first use, too slowly for the
            // 10 ms the PC waits for a command's answer. EXIT_MODE leaves a resting valve as it is.
            foreach (Simulated_Valve_Class valve in valves.Values)
            {
                SV_Message warm_up = valve.Answer(new SV_Command_Message(valve.ID, Protocol_Option_Bits_e.None, cmnd_type_e.EXIT_MODE));
                warm_up.setAsTransmitted();
                warm_up.Dispose();
                break;
            }
            Port_Class port = new Port_Class(args[0]);
            Packet_Builder_Class builder = new Packet_Builder_Class();
            Console.WriteLine("ValveNetwork (device stand-in) on {0}, valves {1}: ready", args[0], string.Join(" ", ids));

            while (true)
            {
                uint count = port.Read(builder.getBuffer(), builder.getBytes_requested(), 1000);
                BuildPacket_Enum result = builder.BuildPacket((byte)count);
                builder.noise_obj->count = 0;
                if (result == BuildPacket_Enum.Building)
                    continue;
                SV_Packet_Class* packet = builder.New_Packet();
                builder.ClearState();
                ISV_Message request = SV_Message.allocate_SV_Message(SV_Message.Get_PM_Type(packet), packet);
                Simulated_Valve_Class valve;
                if (valves.TryGetValue(request.Next_ID, out valve))
                {
                    SV_Message answer = valve.Answer(request);
                    if (answer != null)
                    {
                        answer.setAsTransmitted();
                        byte* frame = (byte*)answer.Packet->data;
                        // answered at the pace of the RS-485 line: 10 bits a byte at 38400 baud
                        System.Threading.Thread.Sleep((frame[1] + 2) * 10000 / 38400);
                        port.Write(frame, frame[1] + 2u);
                        answer.Dispose();
                    }
                    if (valve.Rebooting)
                    {
                        valve.Bootloader(port);
                        builder.ClearState();
                    }
                }
                ((SV_Message)request).Dispose();
            }
        }
    }
}
