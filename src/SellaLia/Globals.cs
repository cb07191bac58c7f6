using System;
using System.Runtime.InteropServices;

namespace SellaLia
{
    // The native helpers the library was written against, on unmanaged memory.
    // Each part of the library adds its own members to this class in its own file.
    public static unsafe partial class Globals
    {
        // Allocates n bytes of unmanaged memory, zeroed.
        public static void* @new(uint n)
        {
            byte* p = (byte*)Marshal.AllocHGlobal((int)Math.Max(n, 1u));
            for (uint i = 0; i < n; i++) p[i] = 0;
            return p;
        }

        public static void delete(void* p)
        {
            if (p != null) Marshal.FreeHGlobal((IntPtr)p);
        }

        // The one "next NVM address" cursor: each datum created without an address takes it
        // and moves it past itself.
        public static ushort Next_Address;
    }
}
