// Stands in for the outside "ds30 Loader" library: the serial port, through libc, since Mono's
// System.IO.Ports cannot open a pseudo-terminal.
using System;
using System.Runtime.InteropServices;

namespace ds30Loader
{
    internal class clsds30Port
    {
        [StructLayout(LayoutKind.Sequential)]
        private struct pollfd
        {
            public int fd;
            public short events;
            public short revents;
        }

        [DllImport("libc", SetLastError = true)]
        private static extern int open(string path, int flags);

        [DllImport("libc")]
        private static extern int close(int fd);

        [DllImport("libc")]
        private static extern IntPtr read(int fd, byte[] buffer, IntPtr count);

        [DllImport("libc")]
        private static extern IntPtr write(int fd, byte[] buffer, IntPtr count);

        [DllImport("libc", SetLastError = true)]
        private static extern int poll(ref pollfd fds, uint nfds, int timeout);

        [DllImport("libc")]
        private static extern int tcgetattr(int fd, IntPtr termios);

        [DllImport("libc")]
        private static extern int tcsetattr(int fd, int optionalActions, IntPtr termios);

        [DllImport("libc")]
        private static extern void cfmakeraw(IntPtr termios);

        [DllImport("libc")]
        private static extern int cfsetspeed(IntPtr termios, uint speed);

        [DllImport("libc")]
        private static extern int tcflush(int fd, int queue);

        private const int O_RDWR = 2, O_NOCTTY = 0x100, TCSANOW = 0, TCIOFLUSH = 2, POLLIN = 1, EINTR = 4;

        private int fd = -1;

        // Opens the port raw, 8N1, and empties it; false when it cannot.
        public bool Open(string portName, int baudRate)
        {
            uint speed;
            switch (baudRate)
            {
            case 9600: speed = 13; break;
            case 19200: speed = 14; break;
            case 38400: speed = 15; break;
            case 57600: speed = 0x1001; break;
            case 115200: speed = 0x1002; break;
            default: return false;
            }
            fd = open(portName, O_RDWR | O_NOCTTY);
            if (fd < 0)
            {
                return false;
            }
            IntPtr termios = Marshal.AllocHGlobal(256);
            bool ok = tcgetattr(fd, termios) == 0;
            if (ok)
            {
                cfmakeraw(termios);
                cfsetspeed(termios, speed);
                ok = tcsetattr(fd, TCSANOW, termios) == 0;
            }
            Marshal.FreeHGlobal(termios);
            if (!ok)
            {
                Close();
                return false;
            }
            tcflush(fd, TCIOFLUSH);
            return true;
        }

        public void Write(byte[] data)
        {
            write(fd, data, (IntPtr)data.Length);
        }

        // The next byte, or -1 when none comes within timeout milliseconds.
        public int ReadByte(int timeout)
        {
            pollfd p = new pollfd { fd = fd, events = POLLIN };
            byte[] b = new byte[1];
            // The runtime's signals interrupt poll (EINTR): wait again for the time that is left.
            System.Diagnostics.Stopwatch waited = System.Diagnostics.Stopwatch.StartNew();
            int ready;
            while ((ready = poll(ref p, 1, Math.Max(0, timeout - (int)waited.ElapsedMilliseconds))) < 0 && Marshal.GetLastWin32Error() == EINTR)
            {
            }
            if (ready > 0 && (long)read(fd, b, (IntPtr)1) == 1)
            {
                return b[0];
            }
            return -1;
        }

        public void Close()
        {
            if (fd >= 0)
            {
                close(fd);
                fd = -1;
            }
        }
    }
}
