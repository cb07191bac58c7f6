/*
 * Stores a two-state value as one byte, which the setters here keep at 0 or 1, in a staged Next
 * value and a committed Last value held by DatumBase_Byte. FromPacket, FromBytes and a successful
 * FromString all set Next through the Next_Value setter, so change notification and validity
 * marking happen in one place. ToPacket, ToBytes and ToString pick Last or Next by
 * Datum_Value_Enum and turn any nonzero stored byte into 1 or true. Commit_postpone copies Next
 * into Last and Revert_postpone copies Last back into Next, validity flags included. The limits
 * are 0 and 1, and bool parameters and results are marshalled as a single byte.
 */
using System;
using System.Linq;
using System.Text;
using System.Runtime.InteropServices;

namespace SellaLia
{
    public abstract class BoolByteDatumBase : DatumBase_Byte
    {
        public override byte Data_Size
        {
            get { return ((byte)0x01); }
        }

        /// <summary>
        /// Setting Last always marks it valid and stores 1 for true and 0 for false. It raises
        /// Next_Changed only when the new Last disagrees with the current Next: with Next true,
        /// setting Last to false raises it and setting Last to true does not.
        /// </summary>
        public virtual bool Last_Value
        {
            // Any nonzero stored byte reads as true, not only 0x01.
            [return: MarshalAs(UnmanagedType.U1)]get { return ((bool)(The_Last_Value != (byte)0x00)); }
            [param: MarshalAs(UnmanagedType.U1)]
            set 
            {
                The_Last_Value = ((value == true) ? ((byte)(0x01)) : ((byte)(0x00)));
                this.LastValid = (bool)true;
                if ((The_Next_Value != (byte)0x00) != value)
                    this.raise_Next_Changed(this);
            }
        }
        public virtual bool Next_Value
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get { return ((bool)(The_Next_Value != (byte)(0x00))); }
            [param: MarshalAs(UnmanagedType.U1)]
            set
            {
                // Stores and notifies when the value differs or when Next is not yet marked valid.
                // So the first assignment after NextValid is false raises Next_Changed even if the
                // byte already matches, and later equal assignments are silent.
                if (((The_Next_Value != (byte)0x00) != value) || (NextValid == (bool)false))
                {
                    The_Next_Value = ((value == true) ? ((byte)(0x01)) : ((byte)(0x00)));
                    this.NextValid = (bool)true;
                    this.raise_Next_Changed(this);
                }
            }
        }

        /// <summary>
        /// Passes 0 and 1 to the base as the byte minimum and maximum.
        /// </summary>
        public BoolByteDatumBase(string Name1, [MarshalAs(UnmanagedType.U1)]bool Read_Only)
            : base(Name1, (byte)0x00, (byte)0x01, Read_Only) { }

        public BoolByteDatumBase(string Name1, ValueType Address1, [MarshalAs(UnmanagedType.U1)]bool Read_Only)
                                    : base(Name1, Address1,  ((byte)0x00), ((byte)0x01), Read_Only) { }

        /// <summary>
        /// Reads one byte at message_offset, and any nonzero byte, such as 0x05, becomes true.
        /// </summary>
        public override void FromPacket(ref SV_Data_Message Message, byte message_offset)
        {
            byte temp;
            temp = Message.FromPacket<byte>(message_offset);
            if (temp != (byte)0x00)
            {
                Next_Value = (bool)true;
            }
            else
            {
                Next_Value = (bool)false;
            }
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public override bool MatchesPacket(ref SV_Data_Message Message, byte message_offset)
        {
            byte temp;

            temp = Message.FromPacket<byte>(message_offset);
            // The packet byte is turned into 0 or 1 before the comparison, so 0x05 in the packet
            // matches a stored true; a Next set through Next_Value always holds 0 or 1.
            temp = ((temp == (byte)0x00) ?  ((byte)0x00) :  ((byte)0x01));

            if (temp == The_Next_Value)
            {
                return (bool)true;
            }
            return (bool)false;
        }

        public override void ToPacket(ref SV_Data_Message Message, byte message_offset, Datum_Value_Enum which)
        {
            byte return_value;

            // If which is not recognized this stays 0x00, so a zero byte is still written at
            // message_offset.
            return_value = 0x00;
            switch (which)
            {
                case Datum_Value_Enum.Last_Value:
                    {
                        return_value =  ((The_Last_Value == (byte)0x00) ?  ((byte)0x00) :  ((byte)0x01));
                        break;
                    }
                case Datum_Value_Enum.Next_Value:
                    {
                        return_value =  ((The_Next_Value == (byte)0x00) ?  ((byte)0x00) :  ((byte)0x01));
                        break;
                    }
                default:
                    {
                        break;
                    }
            }

            Message.ToPacket<byte>(return_value, message_offset);  
        }

        public override void FromBytes(byte[] ByteArray, UInt16 Offset)
        {
            // Reads only ByteArray[Offset]; any nonzero byte is true.
            Next_Value = (bool)(ByteArray[Offset] != (byte)0x00);
        }

        public override void ToBytes(byte[] ByteArray, UInt16 Offset, Datum_Value_Enum which)
        {
            // Unlike ToPacket, an unrecognized which writes nothing and leaves ByteArray[Offset]
            // as it was.
            switch (which)
            {
                case Datum_Value_Enum.Last_Value:
                    {
                        ByteArray[Offset] = ((The_Last_Value == (byte)0x00) ? ((byte)0x00) : ((byte)0x01));
                        break;
                    }
                case Datum_Value_Enum.Next_Value:
                    {
                        ByteArray[Offset] = ((The_Next_Value == (byte)0x00) ? ((byte)0x00) : ((byte)0x01));
                        break;
                    }
            }
        }
        /// <summary>
        /// The generic text is fixed and does not depend on the current limits.
        /// </summary>
        public override void generate_ErrorMessage_Generic()
        {
            StringBuilder ErrMsg = new StringBuilder();

            ErrMsg.Append(string.Format("Accepted values are \"true\" and \"false\""));

            Error_Message_Generic = ErrMsg.ToString();
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public override bool FromString(string InputString)
        {
            bool temp;
            byte temp1;

            temp1 = 0;
            // On failure the warning goes into Last_Error_Message_Value and Next is left as it
            // was; on success the parsed 0 or 1 becomes Next.
            temp = ConvertStringTo(InputString, ref temp1, ref Last_Error_Message_Value);

            if (temp)
            {
                Next_Value = (bool)(temp1 != (byte)0x00);
                return (bool)true;
            }
            return (bool)false;
        }

        /// <summary>
        /// Gives bool.ToString output, True or False; any which other than Last or Next throws
        /// ApplicationException.
        /// </summary>
        public override string ToString(Datum_Value_Enum which)
        {
            switch (which)
            {
                case Datum_Value_Enum.Last_Value:
                    {
                        bool temp;
                        temp =  (bool)(The_Last_Value != (byte)0x00);
                        return (temp.ToString());
                    }
                case Datum_Value_Enum.Next_Value:
                    {
                        bool temp;
                        temp =  (bool)(The_Next_Value != (byte)0x00);
                        return (temp.ToString());
                    }
                default:
                    {
                        throw new ApplicationException("Invalid Enum value in ToString()");
                    }
            }
        }
        /// <summary>
        /// The format argument is ignored.
        /// </summary>
        public override string ToString(Datum_Value_Enum which, string format)
        {
            return (ToString(which));
        }

        /// <summary>
        /// Uses the bool overload and maps true to 1 and false to 0; on failure ConvertedInput
        /// keeps the value it came in with.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public override bool ConvertStringTo(string InputString, ref byte ConvertedInput, ref string Warning)
        {
            bool tempValue;
            bool return_value;

            tempValue = false;
            return_value = ConvertStringTo(InputString, ref tempValue, ref Warning);

            if (return_value)
            {
                ConvertedInput = (byte)((tempValue == false) ? 0x00 : 0x01);
            }
            return (return_value);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public virtual bool ConvertStringTo(string InputString, ref bool ConvertedInput, ref string Warning)
        {
            // bool.TryParse accepts true and false in any letter case, with surrounding
            // whitespace. Anything else, including 1 or null, fails, and the warning quotes the
            // input and adds Error_Message_Generic.
            if (bool.TryParse(InputString, out ConvertedInput))
            {
                return (bool)true;
            }
            Warning = string.Format("\"{0}\" is not a boolean.  {1}", InputString, Error_Message_Generic);
            return (bool)false;
        }

        /// <summary>
        /// Copies Next into Last together with its validity and reports through *changed whether
        /// either one differed; no Next_Changed event is raised here. For example, Next 1 and Last
        /// 0 gives Last 1 and *changed true, and a second call gives false.
        /// </summary>
        public override unsafe void Commit_postpone(bool* changed)
        {
            byte Temp;

            Temp = The_Next_Value;
            if ((The_Last_Value == Temp) && (LastValid == NextValid))
            {
                *changed = false;
                return;
            }
            The_Last_Value = Temp;
            LastValid = NextValid;
            *changed = true;
        }
        /// <summary>
        /// The reverse of Commit_postpone: restores Next and NextValid from Last and LastValid, and
        /// sets *changed false if nothing differed.
        /// </summary>
        public override unsafe void Revert_postpone(bool* changed)
        {
            byte Temp;

            Temp = The_Last_Value;
            if ((The_Next_Value == Temp) && (NextValid == LastValid))
            {
                *changed = false;
                return;
            }
            The_Next_Value = Temp;
            NextValid = LastValid;
            *changed = true;
        }
        /// <summary>
        /// A string is in range only if it parses as a bool and its 0 or 1 then passes the byte
        /// check; a failed parse leaves the parse warning in Error_Message.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public override bool IsInRange(string InputString, ref string Error_Message)
        {
            byte value;
            value = 0;
            if (ConvertStringTo(InputString, ref value, ref Error_Message))
            {
                return (IsInRange(value, ref Error_Message));
            }
            return (bool)false;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public override bool IsInRange(byte val, ref string Error_Message)
        {
            // When the limits come from delegates the generic text is rebuilt first. For example,
            // val 2 against a maximum of 1 gives 2 exceeds Max followed by the generic text, and a
            // value in range clears Error_Message to empty.
            StringBuilder Message = new StringBuilder();

            if (val > Max_Value())
            {
                if (max_min_init_status == Max_Min_Init_Enum.Delegates)
                {
                    generate_ErrorMessage_Generic();
                }
                Message.AppendFormat("{0} exceeds Max.  {1}", val, Error_Message_Generic);
                Error_Message = Message.ToString();
                return ((bool)false);
            }
            if (val < Min_Value())
            {
                if (max_min_init_status == Max_Min_Init_Enum.Delegates)
                {
                    generate_ErrorMessage_Generic();
                }
                Message.AppendFormat("{0} exceeds Min.  {1}", val, Error_Message_Generic);
                Error_Message = Message.ToString();
                return ((bool)false);
            }
            Error_Message = "";
            return ((bool)true);
        }
        /// <summary>
        /// The same inclusive bounds check without building a message.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public override bool IsInRange(byte val)
        {
            return ((val <= Max_Value()) && (val >= Min_Value()));
        }

        /// <summary>
        /// Other must be a BoolByteDatumBase or the cast throws InvalidCastException. The
        /// comparison covers address and both values, but not validity flags or limits.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public override bool IsEqual(Datum_Convert_Interface Other)
        {
            return ((this.Address == Other.Address) && (((BoolByteDatumBase)Other).Next_Value == this.Next_Value)
                        && (((BoolByteDatumBase)Other).Last_Value == this.Last_Value));
        }

        public override void set_defaults_max_min()
        {
            default_min = (byte)(0x00);
            default_max = (byte)(0x01);
        }

        /// <summary>
        /// Reports the limits as acceptable without checking them.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        protected override bool max_min_in_range_of()
        {
            return ((bool)true);
        }
        /// <summary>
        /// Builds a Bool_Byte_Datum with the same name, address and read-only flag, whose
        /// constructor sets limits 0 and 1. It then writes the raw bytes and validity flags
        /// straight into the copy's fields, skipping the setters, so the copy raises no
        /// Next_Changed event.
        /// </summary>
        protected object CreateBoolCopy()
        {
            Bool_Byte_Datum return_member;

            return_member = new Bool_Byte_Datum(Name, (ValueType)Address, Read_Only);

            return_member.The_Next_Value = The_Next_Value;
            return_member.The_Last_Value = The_Last_Value;
            return_member.NextValid = NextValid;
            return_member.LastValid = LastValid;

            return (return_member);
        }
    }
}
