using System;
using System.Runtime.InteropServices;

namespace SellaLia
{
    // The native helpers the library was written against, on unmanaged memory.
    // Each part of the library adds its own members to this class in its own file.
    public static unsafe partial class Module1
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
        // and moves it past itself. The datum families read it under these five names.
        private static ushort next_address;
        public static ushort yy { get { return next_address; } set { next_address = value; } }
        public static ushort base_address { get { return next_address; } set { next_address = value; } }
        public static ushort lasat_address { get { return next_address; } set { next_address = value; } }
        public static ushort GLOBAL_ADDRESS_CALC { get { return next_address; } set { next_address = value; } }
    }

    public static class CommonDefs
    {
        public static ushort End_Addr_Static { get { return Module1.yy; } set { Module1.yy = value; } }
    }
}

namespace _ds30Loader_
{
    public static unsafe partial class Common
    {
        public static void delete(void* p) { SellaLia.Module1.delete(p); }
        public static void delete(void* p, uint size) { SellaLia.Module1.delete(p); }
    }
}
