/*
 * Keeps a 16-bit control word in unmanaged memory, exposes it whole through Value and bit by bit
 * through read-only boolean properties. The constructor allocates and seeds the word, and Dispose
 * frees it, so Value and the bit properties must not be read after Dispose. The equality operators
 * compare the stored words, not references.
 */
using System;
using System.Runtime.InteropServices;

namespace SellaLia
{
    public class Control_Flags_Class : IDisposable
    {
        unsafe Control_Flags_Struct* Control_Flags;

        public unsafe ushort Value
        {
            get { return (*Control_Flags).Value; }
            set { (*Control_Flags).Value = value; }
        }

        public unsafe Control_Flags_Class(ushort  _The_Value)
        {
            // Allocates two bytes, the size of a ushort, and writes the first value through the
            // pointer. The garbage collector does not track this memory, and nothing but Dispose
            // frees it.
            Control_Flags = (Control_Flags_Struct *)Marshal.AllocHGlobal(sizeof(ushort)).ToPointer();
            (*Control_Flags).Value = _The_Value;
        }

        /// <summary>
        /// Each getter masks one bit and tests it. For example, Value 0x0006 makes sw_flex_1_5V and
        /// sw_flex_1_12V true and the rest false. Bits 0 to 8 are the switch states.
        /// </summary>
        public unsafe bool sw_flex_1_0V {  
           get { return(((*Control_Flags).Value & 1) != 0); }   }
        public unsafe bool sw_flex_1_5V {
            get { return (((*Control_Flags).Value & 2) >> 1 != 0); } }
        public unsafe bool sw_flex_1_12V {
            get { return (((*Control_Flags).Value & 4) >> 2 != 0); } }
        public unsafe bool sw_flex_2_0V {
            get { return (((*Control_Flags).Value & 8) >> 3 != 0); } }
        public unsafe bool sw_flex_2_5V {
            get { return (((*Control_Flags).Value & 16) >> 4 != 0); } }
        public unsafe bool sw_flex_2_12V {
            get { return (((*Control_Flags).Value & 32) >> 5 != 0); } }
        public unsafe bool sw_out_1_0V {
            get { return (((*Control_Flags).Value & 64) >> 6 != 0); } }
        public unsafe bool sw_out_1_5V {
            get { return (((*Control_Flags).Value & 128) >> 7 != 0); } }
        public unsafe bool sw_out_1_12V {
            get { return (((*Control_Flags).Value & 256) >> 8 != 0); } }
        
        /// <summary>
        /// Bits 9 to 15 carry the input and vehicle states, with enabled as the top bit 0x8000.
        /// </summary>
        public unsafe bool raise_input {
            get { return (((*Control_Flags).Value & 512) >> 9 != 0); } }
        public unsafe bool dump_input {
            get { return (((*Control_Flags).Value & 1024) >> 1 != 0); } }
        public unsafe bool engine_running {
            get { return (((*Control_Flags).Value & 2048) >> 11 != 0); } }
        public unsafe bool vehicle_stopped {
            get { return (((*Control_Flags).Value & 4096) >> 12 != 0); } }
        public unsafe bool footbrake {
            get { return (((*Control_Flags).Value & 8192) >> 13 != 0); } }
        public unsafe bool ignition {
            get { return (((*Control_Flags).Value & 16384) >> 14 != 0); } }
        public unsafe bool enabled {
            get { return (((*Control_Flags).Value & 32768) >> 15 != 0); } }


        /// <summary>
        /// Two non-null operands are equal when their stored words match. If either is null, the
        /// result is true only when both are. The object casts force a reference comparison, so
        /// this operator is not called again.
        /// </summary>
        public static bool operator ==(Control_Flags_Class A, Control_Flags_Class B)
        {
            unsafe
            { 
                if (((object)A != null) && ((object)B != null))
                {
                    return (*A.Control_Flags).Value == (*B.Control_Flags).Value;
                }
                else
                {
                    return (object)A == (object)B;
                }
            }
        }

        public static bool operator !=(Control_Flags_Class A, Control_Flags_Class B)
        {
            return !(A == B);
        }

        protected virtual unsafe void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Nulling the pointer after freeing means a later dereference hits null instead of
                // freed memory.
                Marshal.FreeHGlobal(new IntPtr(Control_Flags));
                Control_Flags = null;
            }
        }

        public void Dispose()
        {
            Dispose(true);
            // No finalizer is declared, so a disposing value of false never reaches the free.
            GC.SuppressFinalize(this);
        }


    }
}
