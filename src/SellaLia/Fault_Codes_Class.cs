/*
 * Keeps a 16-bit fault-code bit field in unmanaged memory and offers a shared table of fault
 * titles and descriptions, bit tests, value comparison and a binary text form. The constructor
 * allocates the native block and stores the first value. Value, is_set, == and ToString all read
 * or write through that one pointer, so they are only usable between construction and Dispose.
 * Dispose frees the block and sets the pointer to null.
 */
using System;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;

namespace SellaLia
{
    public class FaultCode_Info_Class
    {
        public string Title;
        public string Description;

        public FaultCode_Info_Class(string Title1, string Description1)
        {
            Title = Title1;
            Description = Description1;
        }
    }



    public class Fault_Codes_Class : IDisposable
    {
        /// <summary>
        /// Points to the native block that this instance allocates and owns. Every member reads or
        /// writes the fault bits through it.
        /// </summary>
        unsafe Faultcodes_Struct* Fault_Codes;

        /// <summary>
        /// Holds sixteen title and description pairs, one for each bit a ushort can hold. The array
        /// is static, so all instances share it.
        /// </summary>
        public static FaultCode_Info_Class[] FaultCodeDescriptions = new FaultCode_Info_Class[16]{
            new FaultCode_Info_Class(
                "Angle Sensor Fault",
                "Either an internal valve fault or a lever installed 180 degrees out of position."),
                 new FaultCode_Info_Class(
                "Angle Out of Range Fault",
                "The lever is more than 65 degrees from center - a possible linkage failure."),
                new FaultCode_Info_Class(
                "Pressure Sensor Fault",
                "The pressure sensor used to sense the dump signal is either disconnected or shorted."),
                new FaultCode_Info_Class(
                "5 VDC fault", 
                "Indicates a pressure sensor wiring problem."),
                new FaultCode_Info_Class(
                "CAN data missing", 
                "No CAN bus signals are being received.  The raise feature is disabled."),
                new FaultCode_Info_Class(
                "Low Supply", 
                "The supply voltage is too low to reliably operate valve."),
                new FaultCode_Info_Class(
                "Out1 voltage out of range", 
                "An unexpected voltage signal on Valve pin 11"),
                new FaultCode_Info_Class(
                "Extreme Board Temperature", 
                "This indicates extreme temperature on the circuit board."),

                new FaultCode_Info_Class(
                "Motor Feedback Fault", 
                "An internal valve fault."),
                 new FaultCode_Info_Class(
                "Motor driver fault", 
                "An internal valve fault."),
                new FaultCode_Info_Class(
                "Motor not reaching target", 
                "An internal valve fault."),
                new FaultCode_Info_Class(
                "Motor Centering out of range", 
                "An internal valve fault."),
                new FaultCode_Info_Class(
                "Suspension too high", 
                "Indicates the suspension is higher than expected.  Valve is not able to correct."),
                new FaultCode_Info_Class(
                "Suspension not raising", 
                "Suspension is not raising due to air pressure, leakage, or other issues."),
                new FaultCode_Info_Class(
                "Unable to close valve", 
                "An internal valve fault."),
                new FaultCode_Info_Class(
                "Valve not responding", 
                "An internal valve fault.")
        };


        public unsafe ushort Value
        {
            get { return (*Fault_Codes).Value; }
            set { (*Fault_Codes).Value = value; }
        }

        /// <summary>
        /// Allocates the native block with AllocHGlobal, which does not zero it, and then writes
        /// the initial value. The caller must call Dispose, or the block is never freed.
        /// </summary>
        public unsafe Fault_Codes_Class(ushort _The_Value)
        {
            Fault_Codes = (Faultcodes_Struct*)Marshal.AllocHGlobal(sizeof(ushort)).ToPointer();
            (*Fault_Codes).Value = _The_Value;
        }


        /// <summary>
        /// Treats the enum value as a bit position. For example, position 3 gives mask 8, and a
        /// Value of 0x000C gives 12 &amp; 8 = 8, so the result is true. Positions 16 to 31 fall
        /// outside the ushort and always give false.
        /// </summary>
        public unsafe bool is_set(Faultcodes_Enum FC)
        {
            return((*Fault_Codes).Value & (1 << (byte)FC)) > 0;
        }


        // Define the is-equal-to operator (==).
        public static unsafe bool operator ==(Fault_Codes_Class A, Fault_Codes_Class B)
        {
            // Casts to object so these null checks do not call this operator again. When both
            // sides are non-null, the stored values are compared, not the references.
            if (((object)A != null) && ((object)B != null))
            {
                return ((*A.Fault_Codes).Value == (*B.Fault_Codes).Value);
            }
            else
            {
                // When at least one side is null, reference equality gives true only if both are
                // null.
                return (object)A == (object)B;
            }
        }

        public static bool operator !=(Fault_Codes_Class A, Fault_Codes_Class B)
        {
            return !(A == B);
        }


        public override unsafe string ToString()
        {
            var SB = new StringBuilder();

            // Prints the value as four groups of four bits, highest nibble first. For example,
            // 0x1A05 becomes "b 0001 1010 0000 0101".
            SB.AppendFormat("b {0} {1} {2} {3}",
                Convert.ToString(((*Fault_Codes).Value >> 12) & 0xF, 2).PadLeft(4, '0'),
                Convert.ToString(((*Fault_Codes).Value >> 8) & 0xF, 2).PadLeft(4, '0'),
                Convert.ToString(((*Fault_Codes).Value >> 4) & 0xF, 2).PadLeft(4, '0'),
                Convert.ToString(((*Fault_Codes).Value >> 0) & 0xF, 2).PadLeft(4, '0'));

            return SB.ToString();
        }



        protected virtual unsafe void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Nulling the pointer after freeing means a second Dispose passes IntPtr.Zero to
                // FreeHGlobal, which does nothing.
                Marshal.FreeHGlobal(new IntPtr(Fault_Codes));
                Fault_Codes = null;
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

    }

}
