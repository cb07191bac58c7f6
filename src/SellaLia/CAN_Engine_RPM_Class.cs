/*
 * Keeps one engine-speed byte in unmanaged memory and converts it to and from an RPM figure on a
 * piecewise scale whose steps grow coarser at higher speeds. Value reads and writes the raw byte,
 * and Converted applies the scale in both directions. The two operators compare the stored bytes,
 * and ToString shows the byte as two binary nibbles. The constructor allocates the byte and
 * Dispose(true) frees it and clears the pointer.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;

namespace SellaLia
{
    public class CAN_Engine_RPM_Class : IDisposable
    {
        /// <summary>
        /// Points at one byte of unmanaged memory that this instance allocates and frees.
        /// </summary>
        unsafe byte* Engine_RPM;

        public unsafe byte Value
        {
            get { return (*Engine_RPM); }
            set { (*Engine_RPM)= value; }
        }

        public unsafe ushort Converted
        {
            get
            {
                var n = *Engine_RPM;

                // Raw byte to RPM: 230 is above 221, giving (230-173)*100 = 5700; 200 gives
                // (200-125)*50 = 3750; 100 gives (100-45)*10 = 550; 50 or less is returned
                // unchanged.
                if (n > 173 + 48)  // > 4800
                    return (ushort)((n - 173) * 100);
                else if (n > 125 + 20)   // > 1000
                    return (ushort)((n - 125) * 50);
                else if (n > 50)
                    return (ushort)((n - 45 ) *10);
                else
                    return n;


            }
            set
            {
                // Reverse of the getter, so values round-trip: 5700 gives (5700-4800)/100+221 =
                // 230, 3750 gives 2750/50+145 = 200 and 550 gives 500/10+50 = 100. Integer
                // division drops any part below the step size.
                if (value > 48*100 )
                    *Engine_RPM = (byte)((value - 48 * 100)/100 + (173 + 48));
                else if (value > 1000)
                    *Engine_RPM = (byte)((value - 1000) / 50 + (125 + 20));
                else if (value > 50)
                    *Engine_RPM = (byte)((value -50)/10 + 50);
                else
                    *Engine_RPM = (byte)value;
            }
        }

        public unsafe CAN_Engine_RPM_Class(byte _The_Value)
        {
            // AllocHGlobal reserves exactly one byte, which holds the whole state of the instance.
            Engine_RPM = (byte *)Marshal.AllocHGlobal(sizeof(byte)).ToPointer();
            *Engine_RPM = _The_Value;
        }


        // Define the is-equal-to operator (==).
        public static unsafe bool operator ==(CAN_Engine_RPM_Class A, CAN_Engine_RPM_Class B)
        {
            // The casts to object make these null tests compare references instead of calling this
            // operator again.
            if (((object)A != null) && ((object)B != null))
            {
                return (*A.Engine_RPM == *B.Engine_RPM);
            }
            else
            {
                return (object)A == (object)B;
            }
        }

        public static bool operator !=(CAN_Engine_RPM_Class A, CAN_Engine_RPM_Class B)
        {
            return !(A == B);
        }


        public override unsafe string ToString()
        {
            var SB = new StringBuilder();

            // For example, 0xA5 is formatted as "b 1010 0101", high nibble first, each nibble
            // padded to four digits.
            SB.AppendFormat("b {0} {1}",
                Convert.ToString((((*Engine_RPM)) >> 4) & 0xF, 2).PadLeft(4, '0'),
                Convert.ToString((((*Engine_RPM)) >> 0) & 0xF, 2).PadLeft(4, '0'));

            return SB.ToString();
        }



        protected virtual unsafe void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Frees the byte allocated by the constructor and nulls the pointer, so any later
                // read or write through the properties has no memory to use.
                Marshal.FreeHGlobal(new IntPtr(Engine_RPM));
                Engine_RPM = null;
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

    }



}
