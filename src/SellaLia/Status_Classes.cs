/*
 * Holds small device status words in typed wrappers that decode their bit fields into flags, enums
 * and display text. Five classes keep the raw value in a block from Globals.@new, allocated in the
 * constructor and released through Globals.delete when Dispose is called, after which the pointer
 * is null. Timeouts_Class instead forwards each call on such a block to Globals timer functions.
 * Susp_Mode_Class and Tag_Mode_Class hold a managed enum plus a validity flag, and
 * Fill_Exhaust_Class just holds four numbers. The equality operators compare the stored value, and
 * most ToString overloads combine a description with a numeric or binary form chosen by
 * ConvEnumStrEnum flags.
 */
using System;
using System.Text;

using System.Runtime.InteropServices;

namespace SellaLia
{
    /// <summary>
    /// Keeps a 16-bit test suite word: the low two bits are the suite state, and the second byte in
    /// memory encodes the last failed test.
    /// </summary>
    public class Test_Suite_Info_Class : IDisposable
    {
        /// <summary>
        /// Null after Dispose; State, Last_test_failed, All_tests_passed and value then return
        /// fallback values instead of reading it.
        /// </summary>
        unsafe protected info_u* info;

        public unsafe Test_Suite_State_Enum State
        {
            get
            {
                // A freed block reads as Failed.
                if (info == null)
                    return Test_Suite_State_Enum.Failed;
                return (Test_Suite_State_Enum)(((UInt16)(*((UInt16*)info))) & 3);
            }
            set
            {
                // Replaces only the low two bits: (old ^ v) & 3 keeps the bits that differ, and
                // XOR with old flips just those. For old 0x0105 and v 2, 0x0107 & 3 is 3, and
                // 0x0105 ^ 3 gives 0x0106.
                if (info != null)
                    *((UInt16*)info) = (UInt16)((((*((UInt16*)info)) ^ ((UInt16)value)) & 3) ^ (*((UInt16*)info)));
            }
        }
        public unsafe sbyte Last_test_failed
        {
            get
            {
                // The stored byte is an offset code: 255 means no failure and reads 0, and 0 reads
                // -1. Any other byte is returned as sbyte, so 200 comes back as -56.
                if (info != null)
                    switch (((byte*)info)[1])
                    {
                        case 255:
                            return 0;
                        case 0:
                            return -1;
                        default:
                            return (sbyte)(((byte*)info)[1]);
                    }
                return 0;
            }
            set
            {
                // Inverse of the getter: -1 stores 0 and 0 stores 255. Any other number is stored
                // as its byte, so a round trip returns the written value, for example -56 stores
                // 200 and reads back -56.
                if (info != null)
                    ((byte*)info)[1] = (byte)(value == -1 ? 0 : value == 0 ? 255 : value);
            }
        }
        public unsafe bool All_tests_passed
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                // True when the second byte is 0, the same stored state that Last_test_failed
                // reports as -1. A freed block gives false.
                return info != null ? (((byte*)info)[1] == 0) : false;
            }
        }
        public unsafe UInt16 value
        {
            get
            {
                // Returns the whole word, state bits and failure byte together. 255 is the
                // fallback for a freed block, so it reads the same as a stored 255.
                return (info != null) ? ((UInt16)(*((UInt16*)info))) : (UInt16)255;
            }
            set
            {
                if (info != null)
                    *((UInt16*)info) = value;
            }
        }
        public unsafe byte TestSuiteNo_Complete
        {
            get
            {
                // Maps the low two state bits: 0 gives 1, 2 gives 2, and both 1 and 3 give 0.
                switch ((UInt16)((*((UInt16*)info)) & 3))
                {
                    case 0:
                        return 1;
                    case 2:
                        return 2;
                    case 3:
                        return 0;
                    default:
                        return 0;
                }
            }
        }
        public unsafe Test_Suite_Info_Class(UInt16 _The_Value)
        {
            // The initial word goes into the first 16 bits of the block, which is where every
            // accessor above reads and writes.
            info = (info_u*)Globals.@new((uint)sizeof(info_u));
            *((UInt16*)info) = _The_Value;
        }
        unsafe private void delete_info()
        {
            // Nulling the field after freeing is what lets the accessors' null checks detect
            // disposal.
            Globals.delete(info);
            info = null;
        }
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            // The block is freed only on the disposing path, which the public Dispose takes.
            if (disposing)
                delete_info();
        }
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
    /// <summary>
    /// Owns a timer object in unmanaged memory and forwards each call to the Globals function of
    /// the same name, passing the stored pointer.
    /// </summary>
    public class Timeouts_Class : IDisposable
    {
        unsafe private Timeouts_uClass* uTimeouts;

        public unsafe UInt16 time_left_ms
        {
            get
            {
                return Globals.get_time_left_ms(uTimeouts);
            }
        }
        public unsafe UInt16 time_elapsed_ms
        {
            get
            {
                return Globals.get_time_elapsed_ms(uTimeouts);
            }
        }
        public unsafe UInt16 timeout_ms
        {
            get
            {
                return Globals.get_timeout_ms(uTimeouts);
            }
            set
            {
                Globals.set_timeout_ms(uTimeouts, value);
            }
        }
        public unsafe Timeouts_Class(UInt16 _timeout_ms)
        {
            // Allocates a fixed 32-byte block and lets Globals.Timeouts_Init set it up with the
            // timeout. The pointer Init returns is the one kept and later freed.
            uTimeouts = Globals.Timeouts_Init((Timeouts_uClass*)Globals.@new(32u), _timeout_ms);
        }
        unsafe private void delete_uTimeouts()
        {
            Globals.delete(uTimeouts);
            uTimeouts = null;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public unsafe bool Start()
        {
            // Start, Update and IsExpired each return the Globals result unchanged, marshalled as
            // a one-byte bool.
            return Globals.Start(uTimeouts);
        }
        [return: MarshalAs(UnmanagedType.U1)]
        public unsafe bool Update()
        {
            return Globals.Update(uTimeouts);
        }
        [return: MarshalAs(UnmanagedType.U1)]
        public unsafe bool IsExpired()
        {
            return Globals.IsExpired(uTimeouts);
        }

        /// <summary>
        /// After disposal uTimeouts is null, and any further call hands null to Globals.
        /// </summary>
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
                delete_uTimeouts();
        }

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
    /// <summary>
    /// Plain holder for four 16-bit fill and exhaust values. The constructor copies them in
    /// argument order, and nothing here checks how they relate.
    /// </summary>
    public class Fill_Exhaust_Class
    {
        public UInt16 Fill_Max;
        public UInt16 Fill_Relax;
        public UInt16 Exhaust_Min;
        public UInt16 Exhaust_Relax;
        public Fill_Exhaust_Class(UInt16 _Fill_Max, UInt16 _Fill_Relax, UInt16 _Exhaust_Min, UInt16 _Exhaust_Relax)
        {
            this.Fill_Max = _Fill_Max;
            this.Fill_Relax = _Fill_Relax;
            this.Exhaust_Min = _Exhaust_Min;
            this.Exhaust_Relax = _Exhaust_Relax;
        }
    }
    public partial class Susp_Mode_Class
    {
        /// <summary>
        /// Set only by the Value setter.
        /// </summary>
        private bool the_valid;
        private susp_mode_e Susp_Mode;
        public bool valid
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return this.the_valid;
            }
        }
        public susp_mode_e Value
        {
            get
            {
                return this.Susp_Mode;
            }
            set
            {
                this.Susp_Mode = value;

                // Numbers 0 to 11 count as valid; any larger byte, such as 12, makes the flag
                // false.
                if ((byte)value <= 11)
                    the_valid = true;
                else
                    the_valid = false;
            }
        }
        public Susp_Mode_Class(susp_mode_e _The_Value)
        {
            this.Value = _The_Value;
        }
        /// <summary>
        /// Compares the stored modes of two instances; null equals only null.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool operator ==(Susp_Mode_Class A, Susp_Mode_Class B)
        {
            if ((object)A != null && (object)B != null)
                return (A.Susp_Mode == B.Susp_Mode);
            else
                return (object)A == (object)B;
        }
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool operator !=(Susp_Mode_Class A, Susp_Mode_Class B)
        {
            return !(A == B);
        }
        public override string ToString()
        {
            // The default text is the name alone, without the number.
            return ToString(ConvEnumStrEnum.Discription);
        }
        public virtual string ToString(ConvEnumStrEnum options)
        {
            // With the Long flag, o holds the mode as its byte number, and the Discription flag
            // then decides whether a name comes first. A stored 12 gives invalid (12) with both
            // flags, just 12 with Long alone, and null with neither.
            string o = ((options & ConvEnumStrEnum.Long) == ConvEnumStrEnum.Long) ? Convert.ToString((byte)Susp_Mode) : null;

            if ((options & ConvEnumStrEnum.Discription) == ConvEnumStrEnum.Discription)
                return (the_valid ? Susp_Mode.ToString() : "invalid") + (o != null ? " (" + o + ")" : "");
            return o;
        }
    }
    public partial class Tag_Mode_Class
    {
        private bool the_valid;
        private tag_mode_e Tag_Mode;
        public bool valid
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return this.the_valid;
            }
        }
        public tag_mode_e Value
        {
            get
            {
                return this.Tag_Mode;
            }
            set
            {
                this.Tag_Mode = value;

                // Tag modes 0 to 8 are valid; anything above 8 sets the flag false.
                if ((byte)value <= 8)
                    this.the_valid = true;
                else
                    this.the_valid = false;
            }
        }
        public Tag_Mode_Class(tag_mode_e _The_Value)
        {
            this.Value = _The_Value;
        }
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool operator ==(Tag_Mode_Class A, Tag_Mode_Class B)
        {
            if ((object)A != null && (object)B != null)
                return (A.Tag_Mode == B.Tag_Mode);
            else
                return (object)A == (object)B;
        }
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool operator !=(Tag_Mode_Class A, Tag_Mode_Class B)
        {
            return !(A == B);
        }
        public override string ToString()
        {
            return ToString(ConvEnumStrEnum.Discription);
        }
        public virtual string ToString(ConvEnumStrEnum options)
        {
            // Same scheme as Susp_Mode_Class: Long adds the number, and Discription gives the enum
            // name, or invalid when the flag is false.
            string o = ((options & ConvEnumStrEnum.Long) == ConvEnumStrEnum.Long) ? Convert.ToString((byte)Tag_Mode) : null;

            if ((options & ConvEnumStrEnum.Discription) == ConvEnumStrEnum.Discription)
                return (the_valid ? Tag_Mode.ToString() : "invalid") + (o != null ? " (" + o + ")" : "");
            return o;
        }
    }
    /// <summary>
    /// Decodes a 16-bit motor fault register held in unmanaged memory. Bits 0 to 7 are the eight
    /// overcurrent flags, bits 8 and 9 are open load on phases A and B, bit 10 is stall, bit 11
    /// undervoltage and bit 12 overvoltage. Bits 13 and 14 together form the temperature warning,
    /// and bit 15 is the fault code flag.
    /// </summary>
    public class Motor_Fault_Reg_Class : IDisposable
    {
        unsafe protected mtr_flt_reg_Struct* mtr_flt_reg;

        public unsafe UInt16 Value
        {
            get
            {
                return *((UInt16*)mtr_flt_reg);
            }
            set
            {
                *((UInt16*)mtr_flt_reg) = value;
            }
        }
        /// <summary>
        /// Each flag shifts the word right and casts to byte before masking. The cast keeps the low
        /// eight bits, so the wanted bit is still bit 0.
        /// </summary>
        public unsafe bool OvercurrentAMinHigh
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return ((((byte)(*((UInt16*)mtr_flt_reg) >> 2)) & 1) != 0);
            }
        }
        public unsafe bool OvercurrentAMinLow
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return ((((byte)(*((UInt16*)mtr_flt_reg) >> 3)) & 1) != 0);
            }
        }
        /// <summary>
        /// The A Pos pair are bits 0 and 1 and the A Min pair bits 2 and 3, so the property order
        /// here does not follow the bit order.
        /// </summary>
        public unsafe bool OvercurrentAPosHigh
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return (((byte)(*((UInt16*)mtr_flt_reg)) & 1) != 0);
            }
        }
        public unsafe bool OvercurrentAPosLow
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return ((((byte)(*((UInt16*)mtr_flt_reg) >> 1)) & 1) != 0);
            }
        }
        public unsafe bool OvercurrentBMinHigh
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return ((((byte)(*((UInt16*)mtr_flt_reg) >> 6)) & 1) != 0);
            }
        }
        public unsafe bool OvercurrentBMinLow
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return ((((byte)(*((UInt16*)mtr_flt_reg) >> 7)) & 1) != 0);
            }
        }
        public unsafe bool OvercurrentBPosHigh
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return ((((byte)(*((UInt16*)mtr_flt_reg) >> 4)) & 1) != 0);
            }
        }
        public unsafe bool OvercurrentBPosLow
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return ((((byte)(*((UInt16*)mtr_flt_reg) >> 5)) & 1) != 0);
            }
        }
        public unsafe bool FaultCodeFlag
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return ((((byte)(*((UInt16*)mtr_flt_reg) >> 15)) & 1) != 0);
            }
        }
        public unsafe bool OpenLoadPhaseA
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                // Reads bit 8 as the lowest bit of the second byte in memory, which matches the
                // word's bit 8 on a little-endian machine.
                return (((byte)((byte*)mtr_flt_reg)[1] & 1) != 0);
            }
        }
        public unsafe bool OpenLoadPhaseB
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return ((((byte)(*((UInt16*)mtr_flt_reg) >> 9)) & 1) != 0);
            }
        }
        public unsafe bool OvervoltageFlag
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return ((((byte)(*((UInt16*)mtr_flt_reg) >> 12)) & 1) != 0);
            }
        }
        public unsafe bool StallDetect
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return ((((byte)(*((UInt16*)mtr_flt_reg) >> 10)) & 1) != 0);
            }
        }
        public unsafe bool TemperatureWarning
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                // Either of bits 13 and 14 sets the warning; the two are not told apart.
                return (((*((UInt16*)mtr_flt_reg)) & (0x6000)) != 0);
            }
        }
        public unsafe bool UndervoltageFlag
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return ((((byte)(*((UInt16*)mtr_flt_reg) >> 11)) & 1) != 0);
            }
        }
        /// <summary>
        /// Allocates a block the size of mtr_flt_reg_Struct and writes the register word into its
        /// first 16 bits.
        /// </summary>
        public unsafe Motor_Fault_Reg_Class(UInt16 _The_Value)
        {
            mtr_flt_reg = (mtr_flt_reg_Struct*)Globals.@new((uint)sizeof(mtr_flt_reg_Struct));
            *((UInt16*)mtr_flt_reg) = _The_Value;
        }
        unsafe private void delete_mtr_flt_reg()
        {
            Globals.delete(mtr_flt_reg);
            mtr_flt_reg = null;
        }
        public override string ToString()
        {
            return ToString(ConvEnumStrEnum.Discription);
        }
        public unsafe virtual string ToString(ConvEnumStrEnum options)
        {
            StringBuilder sb = new StringBuilder();
            string base2Str;


            if ((options & ConvEnumStrEnum.Long) == ConvEnumStrEnum.Long)
            {
                // t is the word shifted by 4, so it keeps twelve bits, and PadLeft only pads,
                // never trims. For 0x8012 the output is b 100000000001 0010, while words below
                // 0x100 give two four-digit groups.
                UInt16 t = ((UInt16)((*((UInt16*)mtr_flt_reg)) >> 4));
                UInt16 t2 = (UInt16)(((*((UInt16*)mtr_flt_reg)) & 0xF));
                sb.AppendFormat("b {0} {1}", Convert.ToString(((UInt16)(t)), 2).PadLeft(4, '0'), Convert.ToString(((UInt16)(t2)), 2).PadLeft(4, '0'));
                base2Str = sb.ToString();
                // Cleared so the description below can reuse the builder.
                sb.Clear();
            }
            else
                base2Str = null;

            if ((options & ConvEnumStrEnum.Discription) == ConvEnumStrEnum.Discription)
            {
                // Lines are added in a fixed order, the fault code flag first and then bits 0 to
                // 14, each ended by AppendLine. A zero word without the Long flag yields an empty
                // string.
                if (((byte)(*((UInt16*)mtr_flt_reg) >> 15) & 1) != 0)
                    sb.AppendLine("Fault Code Flag Set");


                if (((*((UInt16*)mtr_flt_reg)) & 1) != 0)
                    sb.AppendLine("Overcurrent A Pos High side");
                if (((byte)(*((UInt16*)mtr_flt_reg) >> 1) & 1) != 0)
                    sb.AppendLine("Overcurrent A Pos Low side");


                if (((byte)(*((UInt16*)mtr_flt_reg) >> 2) & 1) != 0)
                    sb.AppendLine("Overcurrent A Min High side");
                if (((byte)(*((UInt16*)mtr_flt_reg) >> 3) & 1) != 0)
                    sb.AppendLine("Overcurrent A Min Low side");


                if (((byte)(*((UInt16*)mtr_flt_reg) >> 4) & 1) != 0)
                    sb.AppendLine("Overcurrent B Pos High side");
                if (((byte)(*((UInt16*)mtr_flt_reg) >> 5) & 1) != 0)
                    sb.AppendLine("Overcurrent B Pos Low side");


                if (((byte)(*((UInt16*)mtr_flt_reg) >> 6) & 1) != 0)
                    sb.AppendLine("Overcurrent B Min High side");
                if (((byte)(*((UInt16*)mtr_flt_reg) >> 7) & 1) != 0)
                    sb.AppendLine("Overcurrent B Min Low side");


                if (((byte)((byte*)mtr_flt_reg)[1] & 1) != 0)
                    sb.AppendLine("Open Load Phase A");
                if (((byte)(*((UInt16*)mtr_flt_reg) >> 9) & 1) != 0)
                    sb.AppendLine("Open Load Phase B");


                if (((byte)(*((UInt16*)mtr_flt_reg) >> 10) & 1) != 0)
                    sb.AppendLine("Stall Detect Set");


                if (((byte)(*((UInt16*)mtr_flt_reg) >> 11) & 1) != 0)
                    sb.AppendLine("VBB Undervoltage Set");


                if (((byte)(*((UInt16*)mtr_flt_reg) >> 12) & 1) != 0)
                    sb.AppendLine("VBB Overvolage Flag Set");


                if (((*((UInt16*)mtr_flt_reg)) & (0x6000)) != 0)
                    sb.AppendLine("Temperature Warning Flag Set");



                // The binary form comes last, after the final newline, in parentheses with a
                // trailing space.
                if (base2Str != null)
                    sb.AppendFormat("({0}) ", base2Str);

                return sb.ToString();
            }
            // Without Discription the binary string is returned alone, or null when Long is also
            // missing.
            return base2Str;
        }
        [return: MarshalAs(UnmanagedType.U1)]
        public static unsafe bool operator ==(Motor_Fault_Reg_Class A, Motor_Fault_Reg_Class B)
        {
            // Equal when both registers hold the same 16-bit word; null equals only null.
            if ((object)A != null && (object)B != null)
                return (*((UInt16*)A.mtr_flt_reg) == *((UInt16*)B.mtr_flt_reg));
            else
                return (object)A == (object)B;
        }
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool operator !=(Motor_Fault_Reg_Class A, Motor_Fault_Reg_Class B)
        {
            return !(A == B);
        }

        protected virtual unsafe void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
                delete_mtr_flt_reg();
        }

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
    /// <summary>
    /// Decodes a one-byte motor status: bits 0 to 2 give the mode, bits 4 and 5 the movement, and
    /// bits 6 and 7 the direction. Bit 3 is not decoded by mode, move or dir.
    /// </summary>
    public class Motor_Status_Class : IDisposable
    {
        unsafe protected Motor_Status_Struct* Motor_Status;
        /// <summary>
        /// Builds the mode, move and direction words joined by commas. Mode values 5 to 7 and
        /// direction 3 append nothing, leaving an empty slot between commas. For 0x91 the parts are
        /// 1, 1 and 2, giving normal, hold, fwd.
        /// </summary>
        unsafe protected string Motor_Status_Enum_ToString()
        {
            StringBuilder sb = new StringBuilder();
            switch ((*(byte*)Motor_Status) & 7)
            {
                case 0:
                    sb.Append("disabl");
                    break;
                case 1:
                    sb.Append("normal");
                    break;
                case 2:
                    sb.Append("FMctr");
                    break;
                case 3:
                    sb.Append("udctr");
                    break;
                case 4:
                    sb.Append("limp");
                    break;
            }
            sb.Append(", ");
            switch ((((*(byte*)Motor_Status) >> 4) & 3))
            {
                case 0:
                    sb.Append("dis");
                    break;
                case 1:
                    sb.Append("hold");
                    break;
                case 2:
                    sb.Append("go");
                    break;
                case 3:
                    sb.Append("back");
                    break;
            }
            sb.Append(", ");
            // No mask is needed here, because shifting a byte right by 6 leaves only 0 to 3.
            switch ((((*(byte*)Motor_Status) >> 6)))
            {
                case 0:
                    sb.Append("stop");
                    break;
                case 1:
                    sb.Append("rev");
                    break;
                case 2:
                    sb.Append("fwd");
                    break;
            }

            return sb.ToString();
        }
        public unsafe byte Value
        {
            get
            {
                return *(byte*)Motor_Status;
            }
            set
            {
                *(byte*)Motor_Status = value;
            }
        }
        public unsafe mtr_mode_e mode
        {
            get
            {
                return (mtr_mode_e)(((*(byte*)Motor_Status) & 7));
            }
        }
        public unsafe mtr_move_e move
        {
            get
            {
                // Masking with 3 << 4 (0x30) before shifting isolates bits 4 and 5.
                return (mtr_move_e)((((*(byte*)Motor_Status) & (3 << 4)) >> 4));
            }
        }
        public unsafe mtr_dir_e dir
        {
            get
            {
                return (mtr_dir_e)((((*(byte*)Motor_Status)) >> 6));
            }
        }
        public unsafe Motor_Status_Class(byte _The_Value)
        {
            Motor_Status = (Motor_Status_Struct*)Globals.@new((uint)sizeof(Motor_Status_Struct));
            *(byte*)Motor_Status = _The_Value;
        }
        unsafe private void delete_Motor_Status()
        {
            Globals.delete(Motor_Status);
            Motor_Status = null;
        }
        public override string ToString()
        {
            return ToString(ConvEnumStrEnum.Discription);
        }
        public unsafe virtual string ToString(ConvEnumStrEnum options)
        {
            StringBuilder sb = new StringBuilder();
            string base2Str;


            if ((options & ConvEnumStrEnum.Long) == ConvEnumStrEnum.Long)
            {
                // Splits the byte into high and low nibbles, each padded to four binary digits, so
                // 0x91 gives b 1001 0001.
                byte t = ((byte)(((*(byte*)Motor_Status) & 0xF0) >> 4));
                byte t2 = ((byte)((*(byte*)Motor_Status) & 0xF));
                sb.AppendFormat("b {0} {1}", Convert.ToString(((byte)(t)), 2).PadLeft(4, '0'), Convert.ToString(((byte)(t2)), 2).PadLeft(4, '0'));
                base2Str = sb.ToString();
                sb.Clear();
            }
            else
                base2Str = null;

            if ((options & ConvEnumStrEnum.Discription) == ConvEnumStrEnum.Discription)
            {
                // With both flags set, 0x91 renders as normal, hold, fwd (b 1001 0001) followed by
                // a trailing space.
                if (base2Str != null)
                    sb.AppendFormat("{0} ({1}) ", Motor_Status_Enum_ToString(), base2Str);
                else
                    sb.Append(Motor_Status_Enum_ToString());

                return sb.ToString();
            }
            return base2Str;
        }
        [return: MarshalAs(UnmanagedType.U1)]
        public static unsafe bool operator ==(Motor_Status_Class A, Motor_Status_Class B)
        {
            if ((object)A != null && (object)B != null)
                return ((*(byte*)A.Motor_Status) == (*(byte*)B.Motor_Status));
            else
                return (object)A == (object)B;
        }
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool operator !=(Motor_Status_Class A, Motor_Status_Class B)
        {
            return !(A == B);
        }

        protected virtual unsafe void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
                delete_Motor_Status();
        }

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
    public partial class System_Status_Class : IDisposable
    {
        unsafe private System_Status_Struct* System_Status;

        public unsafe byte Value
        {
            get
            {
                return *(byte*)System_Status;
            }
            set
            {
                *(byte*)System_Status = value;
            }
        }
        /// <summary>
        /// The low six bits are the status index that ToString looks up; the top two bits belong to
        /// Mode_Override.
        /// </summary>
        public unsafe System_Status_e Status
        {
            get
            {
                return (System_Status_e)((*(byte*)System_Status) & 0x3F);
            }
        }
        public unsafe Mode_Ovrrd_Stat_e Mode_Override
        {
            get
            {
                // Shifting the byte right by 6 leaves the two override bits, a value from 0 to 3.
                return (Mode_Ovrrd_Stat_e)((*(byte*)System_Status) >> 6);
            }
        }

        public unsafe System_Status_Class(byte _The_Value)
        {
            System_Status = (System_Status_Struct*)Globals.@new((uint)sizeof(System_Status_Struct));
            *(byte*)System_Status = _The_Value;
        }
        unsafe private void delete_System_Status()
        {
            Globals.delete(System_Status);
            System_Status = null;
        }
        [return: MarshalAs(UnmanagedType.U1)]
        public static unsafe bool operator ==(System_Status_Class A, System_Status_Class B)
        {
            if ((object)A != null && (object)B != null)
                return ((*(byte*)A.System_Status) == (*(byte*)B.System_Status));
            else
                return (object)A == (object)B;
        }
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool operator !=(System_Status_Class A, System_Status_Class B)
        {
            return !(A == B);
        }
        public override string ToString()
        {
            return ToString(ConvEnumStrEnum.Discription);
        }
        /// <summary>
        /// Indexed by Status. Its 17 entries cover 0 to 16, and higher six-bit values up to 63 show
        /// as Unknown.
        /// </summary>
        private static readonly string[] Status_Text = { "Start Up", "Power Up Tests", "Disabled", "Manual Test",
            "Full Exhaust", "Pressure Low", "On Bumpers", "Below Low", "Low", "Below Normal", "Normal",
            "Above Normal", "High", "Above High", "Manual Height", "Hold", "Preset" };
        public unsafe virtual string ToString(ConvEnumStrEnum options)
        {
            // The Long number is the whole byte, override bits included. 0x4A (74) has status 10
            // and override 1, and renders as Normal (74).
            string o = ((options & ConvEnumStrEnum.Long) == ConvEnumStrEnum.Long) ? Convert.ToString(*(byte*)System_Status) : null;

            if ((options & ConvEnumStrEnum.Discription) == ConvEnumStrEnum.Discription)
                return ((byte)Status < Status_Text.Length ? Status_Text[(byte)Status] : "Unknown") + (o != null ? " (" + o + ")" : "");
            return o;
        }

        protected virtual unsafe void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
                delete_System_Status();
        }

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
    /// <summary>
    /// Holds one status byte whose eight bits are independent on/off flags, from Out_1_On at bit 0
    /// to Errors_Present at bit 7.
    /// </summary>
    public class Current_Status_Class : IDisposable
    {
        unsafe private Current_Status_Struct* Current_Status;

        public unsafe byte Value
        {
            get
            {
                return *(byte*)Current_Status;
            }
            set
            {
                *(byte*)Current_Status = value;
            }
        }
        public unsafe bool Out_1_On
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return (((*(byte*)Current_Status) & 1) != 0);
            }
        }
        public unsafe bool Flex_1_On
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                // Each flag masks its bit and shifts it down to bit 0; the shift does not change
                // the nonzero test.
                return ((((*(byte*)Current_Status) & 2) >> 1) != 0);
            }
        }
        public unsafe bool Flex_2_On
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return ((((*(byte*)Current_Status) & 4) >> 2) != 0);
            }
        }
        public unsafe bool CAN_Bus_Active
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return ((((*(byte*)Current_Status) & 8) >> 3) != 0);
            }
        }
        public unsafe bool Valve_Exhausting
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return ((((*(byte*)Current_Status) & 16) >> 4) != 0);
            }
        }
        public unsafe bool Valve_Filling
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return ((((*(byte*)Current_Status) & 32) >> 5) != 0);
            }
        }
        public unsafe bool Warnings_Present
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return ((((*(byte*)Current_Status) & 64) >> 6) != 0);
            }
        }
        public unsafe bool Errors_Present
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return ((((*(byte*)Current_Status) & 128) >> 7) != 0);
            }
        }

        /// <summary>
        /// Allocates a block of Current_Status_Struct size and writes the status into its first
        /// byte, where every accessor reads it.
        /// </summary>
        public unsafe Current_Status_Class(byte _The_Value)
        {
            Current_Status = (Current_Status_Struct*)Globals.@new((uint)sizeof(Current_Status_Struct));
            *(byte*)Current_Status = _The_Value;
        }
        unsafe private void delete_Current_Status()
        {
            Globals.delete(Current_Status);
            Current_Status = null;
        }
        [return: MarshalAs(UnmanagedType.U1)]
        public static unsafe bool operator ==(Current_Status_Class A, Current_Status_Class B)
        {
            if ((object)A != null && (object)B != null)
                return ((*(byte*)A.Current_Status) == (*(byte*)B.Current_Status));
            else
                return (object)A == (object)B;
        }
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool operator !=(Current_Status_Class A, Current_Status_Class B)
        {
            return !(A == B);
        }

        public override unsafe string ToString()
        {
            // This class has no options overload. The text is always the two binary nibbles, so
            // 0x2A gives b 0010 1010.
            return "b " + Convert.ToString(((byte)(((*(byte*)Current_Status) & 0xF0) >> 4)), 2).PadLeft(4, '0') + " " + Convert.ToString(((byte)((*(byte*)Current_Status) & 0xF)), 2).PadLeft(4, '0');
        }

        protected virtual unsafe void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            // Frees the byte only on the disposing path; the pointer is null afterwards.
            if (disposing)
                delete_Current_Status();
        }

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
