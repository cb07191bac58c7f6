// Stands in for the outside "ds30 Loader" library: writes a parsed image to the device's bootloader.
//
// The exchange with the bootloader, over settings.portName at settings.baudRate (the program uses
// 38400), 8 data bits, no parity, 1 stop bit, raw bytes; multi-byte values are little-endian:
//  1. Find the bootloader: the loader empties the port, then sends HELLO (0xC1) every 100 ms, for
//     at most 10 s, until it reads 0xC2 followed by the 2-byte device ID (bytes before 0xC2 are
//     skipped, the ID must come within 100 ms). The ID must be the device's (0x0410 for
//     "QuaveVik valve controller", clsds30DeviceDb) or the load fails.
//  2. Write the flash (when settings.writeFlash): the image goes in address order, in blocks of at
//     most 64 bytes at consecutive addresses. Block frame: 0xB1, address (4 bytes), length (1 byte,
//     1..64), data (length bytes), checksum (1 byte: makes the sum of every byte of the frame, 0xB1
//     included, 0 modulo 256). The bootloader stores the block and answers ACK (0x06), or NAK (0x15)
//     when the checksum is wrong. A NAK, another byte or no answer within 1000 ms sends the block
//     again; the third failure ends the load.
//  3. End: the loader sends END (0xE1); the bootloader answers ACK (0x06) within 1000 ms and starts
//     the application: the valve keeps the image and comes back on the bus.
// The device side (stubs/ValveNetwork): after a REBOOT command the addressed valve answers the
// command as usual, leaves the bus and its bootloader waits for HELLO for 5 s, skipping other bytes
// (with no HELLO it goes back on the bus unchanged). It keeps the image by address (a block sent
// again replaces itself) and shows its size in bytes and the 16-bit sum of its bytes.
using System.Collections.Generic;

namespace ds30Loader
{
    public static class clsds30Loader
    {
        // The caller runs WriteDevice on a thread of its own; the stand-in needs nothing more.
        public static bool separateThread;

        private static volatile bool aborting;

        private const byte HELLO = 0xC1, HELLO_ANSWER = 0xC2, BLOCK = 0xB1, END = 0xE1, ACK = 0x06;

        private const int BLOCK_SIZE = 64, ANSWER_TIMEOUT = 1000, HELLO_INTERVAL = 100, HELLO_TRIES = 100, TRIES = 3;

        // dirPath and the int are where the outside library finds its files; the stand-in has none.
        public static void Initialize(string dirPath, int level, ref bool result)
        {
            result = true;
        }

        // Stops a running WriteDevice at its next wait.
        public static void Abort()
        {
            aborting = true;
        }

        // parameters: clsds30Device, clsds30Hex (parsed), clsds30Settings, then an int and a bool
        // that the stand-in does not use. Reports through clsds30Events: WriteData frames the whole
        // load, FindBootloader and WriteFlashData (with progress in percent) its steps.
        public static void WriteDevice(object[] parameters)
        {
            aborting = false;
            clsds30Device device = (clsds30Device)parameters[0];
            clsds30Hex hex = (clsds30Hex)parameters[1];
            clsds30Settings settings = (clsds30Settings)parameters[2];
            clsds30Events.Raise(clsds30EventArgs.OperationType.WriteData, clsds30EventArgs.EventType.Started, 0, null);
            clsds30Port port = new clsds30Port();
            string error;
            if (!port.Open(settings.portName, settings.baudRate))
            {
                error = "Unable to open port " + settings.portName;
            }
            else
            {
                error = FindBootloader(port, device);
                if (error == null && settings.writeFlash)
                {
                    error = WriteFlash(port, hex.image);
                }
                if (error == null && !Send(port, new byte[] { END }))
                {
                    error = aborting ? "Aborted" : "The bootloader did not acknowledge the end";
                }
                port.Close();
            }
            clsds30Events.Raise(clsds30EventArgs.OperationType.WriteData, error == null ? clsds30EventArgs.EventType.Success : clsds30EventArgs.EventType.Failed, 100, error);
        }

        private static string FindBootloader(clsds30Port port, clsds30Device device)
        {
            clsds30Events.Raise(clsds30EventArgs.OperationType.FindBootloader, clsds30EventArgs.EventType.Started, 0, null);
            for (int i = 0; i < HELLO_TRIES && !aborting; i++)
            {
                port.Write(new byte[] { HELLO });
                int b;
                do
                {
                    b = port.ReadByte(HELLO_INTERVAL);
                }
                while (b != -1 && b != HELLO_ANSWER);
                if (b == HELLO_ANSWER)
                {
                    int low = port.ReadByte(HELLO_INTERVAL);
                    int high = port.ReadByte(HELLO_INTERVAL);
                    if (low == -1 || high == -1 || (low | high << 8) != device.id)
                    {
                        return "Wrong device ID";
                    }
                    clsds30Events.Raise(clsds30EventArgs.OperationType.FindBootloader, clsds30EventArgs.EventType.Success, 100, null);
                    return null;
                }
            }
            return aborting ? "Aborted" : "Bootloader not found";
        }

        private static string WriteFlash(clsds30Port port, SortedDictionary<uint, byte> image)
        {
            clsds30Events.Raise(clsds30EventArgs.OperationType.WriteFlashData, clsds30EventArgs.EventType.Started, 0, null);
            List<byte> block = new List<byte>();
            uint start = 0;
            int done = 0;
            foreach (KeyValuePair<uint, byte> b in image)
            {
                if (block.Count == BLOCK_SIZE || (block.Count > 0 && b.Key != start + block.Count))
                {
                    if (!SendBlock(port, start, block))
                    {
                        return aborting ? "Aborted" : "The bootloader did not acknowledge a block";
                    }
                    done += block.Count;
                    clsds30Events.Raise(clsds30EventArgs.OperationType.WriteFlashData, clsds30EventArgs.EventType.Progress, done * 100 / image.Count, null);
                    block.Clear();
                }
                if (block.Count == 0)
                {
                    start = b.Key;
                }
                block.Add(b.Value);
            }
            if (block.Count > 0 && !SendBlock(port, start, block))
            {
                return aborting ? "Aborted" : "The bootloader did not acknowledge a block";
            }
            clsds30Events.Raise(clsds30EventArgs.OperationType.WriteFlashData, clsds30EventArgs.EventType.Success, 100, null);
            return null;
        }

        private static bool SendBlock(clsds30Port port, uint address, List<byte> data)
        {
            List<byte> frame = new List<byte> { BLOCK, (byte)address, (byte)(address >> 8), (byte)(address >> 16), (byte)(address >> 24), (byte)data.Count };
            frame.AddRange(data);
            byte sum = 0;
            foreach (byte b in frame)
            {
                sum += b;
            }
            frame.Add((byte)-sum);
            return Send(port, frame.ToArray());
        }

        // Sends a frame until the bootloader acknowledges it, at most TRIES times.
        private static bool Send(clsds30Port port, byte[] frame)
        {
            for (int i = 0; i < TRIES && !aborting; i++)
            {
                port.Write(frame);
                if (port.ReadByte(ANSWER_TIMEOUT) == ACK)
                {
                    return true;
                }
            }
            return false;
        }
    }
}
