// The serial port calls COM_Resource makes, on libc (open/termios/poll/read/write), as Mono's
// System.IO.Ports cannot open a pseudo-terminal. A handle is the file descriptor + 1 cast to
// void*, so null means "no port" (descriptor 0 is stdin). Non-zero results mean success.
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace SellaLia
{
    public static unsafe partial class Common
    {
        /// <summary>
        /// Flag, speed and errno values passed straight to libc, so they must equal that libc's own
        /// definitions; B38400 is a speed code for cfsetspeed, not a baud count.
        /// </summary>
        private const int O_RDWR = 2, O_NOCTTY = 0x100, TCSANOW = 0, POLLIN = 1, EINTR = 4;
        private const uint B38400 = 15, CSTOPB = 0x40, CREAD = 0x80, CLOCAL = 0x800;

        // The timeouts SetCommTimeouts set, per handle: ReadFile waits for them.
        private static Dictionary<long, _COMMTIMEOUTS> port_timeouts = new Dictionary<long, _COMMTIMEOUTS>();

        /// <summary>
        /// SetLastError lets interrupted and callers read errno through Marshal.GetLastWin32Error
        /// after each call.
        /// </summary>
        [DllImport("libc", EntryPoint = "open", SetLastError = true)]
        private static extern int libc_open(string path, int flags);
        [DllImport("libc", EntryPoint = "close", SetLastError = true)]
        private static extern int libc_close(int fd);
        [DllImport("libc", EntryPoint = "read", SetLastError = true)]
        private static extern long libc_read(int fd, void* buffer, ulong count);
        [DllImport("libc", EntryPoint = "write", SetLastError = true)]
        private static extern long libc_write(int fd, void* buffer, ulong count);
        [DllImport("libc", EntryPoint = "poll", SetLastError = true)]
        private static extern int libc_poll(int* pollfd, ulong count, int timeout_ms);
        [DllImport("libc", SetLastError = true)]
        private static extern int tcgetattr(int fd, byte* termios);
        [DllImport("libc", SetLastError = true)]
        private static extern int tcsetattr(int fd, int when, byte* termios);
        [DllImport("libc")]
        private static extern void cfmakeraw(byte* termios);
        [DllImport("libc", SetLastError = true)]
        private static extern int cfsetspeed(byte* termios, uint speed);
        [DllImport("libc", SetLastError = true)]
        private static extern int tcflush(int fd, int queue);
        [DllImport("libc")]
        private static extern System.IntPtr strerror(int error);

        /// <summary>
        /// Undoes the handle encoding: handle 4 gives descriptor 3.
        /// </summary>
        private static int fd_of(void* handle) { return (int)((long)handle - 1); }

        // Opens the port raw at 38400 8N1; null on failure (Marshal.GetLastWin32Error tells why).
        public static void* CreateFile(string port)
        {
            // O_NOCTTY keeps the port from becoming the controlling terminal of the process.
            int fd = libc_open(port, O_RDWR | O_NOCTTY);
            if (fd < 0)
                return null;
            // The buffer is larger than libc's termios, so tcgetattr cannot write past it; c_cflag
            // is the third 32-bit field, at byte 8.
            byte* termios = stackalloc byte[256];
            uint* cflag = (uint*)(termios + 8);
            if (tcgetattr(fd, termios) != 0)
            {
                // The descriptor is closed on every failure path, so a null result never leaves a
                // port open.
                libc_close(fd);
                return null;
            }
            // cfmakeraw turns off line editing, echo and character translation and sets 8 data
            // bits with no parity; clearing CSTOPB then gives one stop bit, CREAD enables the
            // receiver and CLOCAL ignores modem control lines.
            cfmakeraw(termios);
            *cflag = (*cflag & ~CSTOPB) | CREAD | CLOCAL;
            // TCSANOW applies the settings at once, without waiting for output to drain.
            if (cfsetspeed(termios, B38400) != 0 || tcsetattr(fd, TCSANOW, termios) != 0)
            {
                libc_close(fd);
                return null;
            }
            return (void*)(fd + 1L);
        }

        public static int CloseHandle(void* handle)
        {
            // The timeouts are dropped first, because the OS can hand the same descriptor, and so
            // the same handle key, to the next CreateFile.
            lock (port_timeouts) port_timeouts.Remove((long)handle);
            return libc_close(fd_of(handle)) == 0 ? 1 : 0;
        }

        public static int SetCommTimeouts(void* handle, _COMMTIMEOUTS* timeouts)
        {
            if (handle == null)
                return 0;
            // The struct is copied by value, so the caller's memory may be reused afterwards.
            lock (port_timeouts) port_timeouts[(long)handle] = *timeouts;
            return 1;
        }

        public static int PurgeComm(void* handle, PURGE_FLAGS flags)
        {
            bool rx = (flags & PURGE_FLAGS.PURGE_RXCLEAR) != 0, tx = (flags & PURGE_FLAGS.PURGE_TXCLEAR) != 0;
            // Only the two CLEAR flags act; a mask of abort flags alone returns 1 without flushing
            // anything.
            if (!rx && !tx)
                return 1;
            // tcflush queue selectors: 0 input, 1 output, 2 both; RX and TX together give 2.
            return tcflush(fd_of(handle), rx && tx ? 2 : (tx ? 1 : 0)) == 0 ? 1 : 0;
        }

        // Waits up to ReadTotalTimeoutConstant + ReadTotalTimeoutMultiplier * count ms for the first
        // byte, then returns what has arrived, at most count bytes (*bytes_read = 0 on a timeout).
        public static int ReadFile(void* handle, void* buffer, uint count, uint* bytes_read)
        {
            _COMMTIMEOUTS timeouts;
            // With no SetCommTimeouts entry, the default struct gives a 0 ms wait, so poll only
            // checks what is already there.
            lock (port_timeouts) port_timeouts.TryGetValue((long)handle, out timeouts);
            int* pollfd = stackalloc int[2];
            pollfd[0] = fd_of(handle);
            // The second int holds pollfd.events and pollfd.revents; on a little-endian machine
            // this sets events to POLLIN and clears revents.
            pollfd[1] = POLLIN;
            *bytes_read = 0;
            long n;
            do
                n = libc_poll(pollfd, 1, (int)(timeouts.ReadTotalTimeoutConstant + timeouts.ReadTotalTimeoutMultiplier * count));
            while (interrupted(n));
            // Timeout for example: constant 100 and multiplier 2 with count 50 give 200 ms; a
            // timeout (n == 0) or count 0 succeeds with nothing read, and a poll error fails.
            if (n == 0 || count == 0)
                return n < 0 ? 0 : 1;
            do
                n = n < 0 ? -1 : libc_read(fd_of(handle), buffer, count);
            while (interrupted(n));
            // A read that returns 0 after poll reported data, such as a hung-up line, fails like
            // an error.
            if (n <= 0)
                return 0;
            *bytes_read = (uint)n;
            return 1;
        }

        public static int WriteFile(void* handle, void* buffer, uint count, uint* bytes_written)
        {
            long n;
            // Partial writes still succeed; the caller sees the shorter count in *bytes_written.
            do
                n = libc_write(fd_of(handle), buffer, count);
            while (interrupted(n));
            *bytes_written = n < 0 ? 0u : (uint)n;
            return n < 0 ? 0 : 1;
        }

        // The runtime's signals interrupt the calls (EINTR): they are then made again.
        private static bool interrupted(long result) { return result < 0 && Marshal.GetLastWin32Error() == EINTR; }

        // The text of an error number Marshal.GetLastWin32Error gave (errno here, not a Win32 code).
        public static string FormatMessage(int error) { return Marshal.PtrToStringAnsi(strerror(error)); }
    }
}

namespace SellaLia
{
    // Win32 COMMTIMEOUTS, in milliseconds.
    [StructLayout(LayoutKind.Sequential)]
    public struct _COMMTIMEOUTS
    {
        public uint ReadIntervalTimeout;
        public uint ReadTotalTimeoutMultiplier;
        /// <summary>
        /// ReadFile adds this to ReadTotalTimeoutMultiplier times the byte count.
        /// </summary>
        public uint ReadTotalTimeoutConstant;
        public uint WriteTotalTimeoutMultiplier;
        public uint WriteTotalTimeoutConstant;
    }

    [System.Flags]
    public enum PURGE_FLAGS : uint
    {
        PURGE_TXABORT = 0x1,
        PURGE_RXABORT = 0x2,
        PURGE_TXCLEAR = 0x4,
        PURGE_RXCLEAR = 0x8
    }
}
