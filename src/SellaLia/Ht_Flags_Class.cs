/*
 * Keeps an 8-bit status byte in unmanaged memory, with one read-only boolean per bit. ToString
 * renders the byte as fixed-width letter columns, as its decimal value, or both. The
 * ConvEnumStrEnum argument is tested as a bit set. AS_VALUE yields the number and AS_STRING the
 * letters, and with both set the number follows in parentheses. Allocation, disposal and equality
 * follow the same pattern as Control_Flags_Class.
 */
using System;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;

namespace SellaLia
{
    public class Ht_Flags_Class : IDisposable
    {
        unsafe Ht_Flags_Struct* Ht_Flags;

        public unsafe byte Value
        {
            get { return (*Ht_Flags).Value; }
            set { (*Ht_Flags).Value = value; }
        }

        public unsafe Ht_Flags_Class(byte _The_Value)
        {
            // Allocates one byte, the size of the stored value. Dispose frees it.
            Ht_Flags = (Ht_Flags_Struct*)Marshal.AllocHGlobal(sizeof(byte)).ToPointer();
            (*Ht_Flags).Value = _The_Value;
        }


        public unsafe bool below_setpt
        {
            get { return ((Ht_Flags->Value  &  1) != 0); }
        }

        public unsafe bool above_setpt
        {
            get { return (((Ht_Flags->Value) & 2) >> 1 != 0); }
        }

        public unsafe bool below
        {
            get { return (((Ht_Flags->Value) & 4) >> 2 != 0); }
        }

        public unsafe bool above
        {
            get { return (((Ht_Flags->Value) & 8) >> 3 != 0); }
        }

        public unsafe bool fast_adjust
        {
            get { return (((Ht_Flags->Value) & 16) >> 4 != 0); }
        }

        public unsafe bool hi_dev_adj
        {
            get { return (((Ht_Flags->Value) & 32) >> 5 != 0); }
        }

        public unsafe bool long_adjust
        {
            get { return (((Ht_Flags->Value) & 64) >> 6 != 0); }
        }

        public unsafe bool sens_err
        {
            get { return (((Ht_Flags->Value) & 128) >> 7 != 0); }
        }


        /// <summary>
        /// With no argument, only the letter form is produced, with no number appended.
        /// </summary>
        public override string ToString()
        {
            return ToString(ConvEnumStrEnum.AS_STRING);
        }

        public unsafe virtual string ToString(ConvEnumStrEnum options)
        {
            StringBuilder SB;
            string o;

            // o holds the decimal text when AS_VALUE is requested. Otherwise it is null, and the
            // null later means no number is appended.
            if (((byte)options & (byte)ConvEnumStrEnum.AS_VALUE) != 0)
            {
                var value = Value;
                o = Convert.ToString(value);
            }
            else
            {
                o = null;
            }

            // Columns run from bit 7 down to bit 4. Each column is one letter, or a dash when the
            // bit is clear, followed by two spaces.
            if (((byte)options & (byte)ConvEnumStrEnum.AS_STRING) != 0) {

                SB = new StringBuilder();

                if (((*Ht_Flags).Value & 128) != 0)  // sens
                    SB.Append("E  ");
                else
                    SB.Append("-  ");


                if (((*Ht_Flags).Value & 64) != 0)  // long
                    SB.Append("L  ");
                else
                    SB.Append("-  ");

                if (((*Ht_Flags).Value & 32) != 0) // hi-adj
                    SB.Append("H  ");
                else
                    SB.Append("-  ");

                if (((*Ht_Flags).Value & 16) != 0)  // fast adj
                    SB.Append("A  ");
                else
                    SB.Append("-  ");

                var value = (*Ht_Flags).Value;


                // Bits 2 and 3 share one column, and bit 2 wins if both are set. Bits 0 and 1
                // share the last column in the same way, with bit 0 winning.
                if ((value & 4) != 0)   // below
                    SB.Append("F  ");
                else if ((value & 8) != 0)
                    SB.Append("E  ");
                else
                    SB.Append("-  ");

                value = (*Ht_Flags).Value;

                if ((value & 1) != 0)  // below setpt
                    SB.Append("A");
                else if ((value & 2) != 0)
                    SB.Append("B");
                else
                    SB.Append("-");


                // For example, Value 133 (bits 7, 2 and 0) with both options gives "E  -  -  -  F
                // A (133)".
                if (o != null)
                {
                    SB .AppendFormat(" ({0})", o);
                }

                return SB.ToString();
            }

            // Reached without AS_STRING. This is the decimal text, or null when neither option bit
            // is set.
            return o;
        }

        

        /// <summary>
        /// If either operand is null, the result is true only when both are. Two non-null operands
        /// compare their stored bytes.
        /// </summary>
        public static unsafe bool operator ==(Ht_Flags_Class A, Ht_Flags_Class B)
        {
            if (((object)A != null) && ((object)B != null))
            {
                return (*A.Ht_Flags).Value == (*B.Ht_Flags).Value;
            }
            else
            {
                return (object)A == (object)B;
            }
        }

        public static bool operator !=(Ht_Flags_Class A, Ht_Flags_Class B)
        {
            return !(A == B);
        }

        protected virtual unsafe void Dispose(bool disposing)
        {
            if (disposing)
            {
                Marshal.FreeHGlobal(new IntPtr(Ht_Flags));
                Ht_Flags = null;
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

    }
}
