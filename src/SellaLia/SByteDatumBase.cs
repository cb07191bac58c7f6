/*
 * A base class for signed-byte datums that hold a pending Next value and a committed Last value,
 * each with its own validity flag. Input from packets, byte arrays and strings all goes through
 * the Next_Value setter, which checks the value against Min_Value() and Max_Value() and raises the
 * change event. Commit_postpone copies Next into Last, and Revert_postpone copies Last back into
 * Next. CopyAsSByteDatum builds an SByte_Datum with the same limits and both values.
 */
using System;
using System.Text;
using System.Runtime.InteropServices;

namespace SellaLia
{
    public abstract class SByteDatumBase : DatumBase_SByte
    {
        public SByteDatumBase(String Name1, Boolean Read_Only1)
            : base(Name1, Read_Only1)
        {
        }

        //---------------------------------------------------------
        public SByteDatumBase(String Name1, ValueType Address1, Boolean Read_Only1)
            : base(Name1, Address1, Read_Only1)
        {
        }

        //---------------------------------------------------------
        public SByteDatumBase(String Name1, SByte min, SByte max, Boolean Read_Only1)
            : base(Name1, min, max, Read_Only1)
        {
        }

        //---------------------------------------------------------
        public SByteDatumBase(String Name1, ValueType Address1, SByte min, SByte max, Boolean Read_Only1)
            : base(Name1, Address1, min, max, Read_Only1)
        {
        }

        //---------------------------------------------------------
        public SByteDatumBase(String Name1, Get_Limit_Delegate min, Get_Limit_Delegate max, Boolean Read_Only1)
            : base(Name1, min, max, Read_Only1)
        {
        }

        //---------------------------------------------------------
        public SByteDatumBase(String Name1, ValueType Address1, Get_Limit_Delegate min, Get_Limit_Delegate max, Boolean Read_Only1)
            : base(Name1, Address1, min, max, Read_Only1)
        {
        }

        //---------------------------------------------------------
        [return: MarshalAs(UnmanagedType.U1)]
        protected override bool max_min_in_range_of()
        {

            // Any pair of limits is accepted here, since every sbyte limit is already within the
            // type's own range.
            return true;
        }

        public virtual sbyte Next_Value
        {
            get
            {
                return The_Next_Value;
            }

            set
            {
                // An out-of-range value is still stored, with NextValid set to false and the
                // reason left in Last_Error_Message_Value. The event fires only if the value or
                // its validity actually changes, so assigning the same value twice raises it once.
                Boolean val_ok = IsInRange(value, ref Last_Error_Message_Value);
                if (The_Next_Value != value || NextValid != val_ok)
                {
                    The_Next_Value = value;
                    NextValid = val_ok;
                    raise_Next_Changed(this);
                }
            }
        }

        //---------------------------------------------------------
        public virtual sbyte Last_Value
        {
            get
            {
                return The_Last_Value;
            }

            set
            {
                // This setter records no error message. It raises the Next-change event whenever
                // the new Last value differs from the current Next value, even though Next itself
                // does not change.
                LastValid = IsInRange(value);
                The_Last_Value = value;
                if (The_Next_Value != value)
                    raise_Next_Changed(this);
            }
        }

        //---------------------------------------------------------
        public override void FromPacket(ref SV_Data_Message Message, byte message_offset)
        {
            // Assigning through the property, rather than the backing field, applies the range
            // check and the change event to packet input.
            Next_Value = Message.FromPacket<sbyte>(message_offset);
        }

        //---------------------------------------------------------
        public override void set_defaults_max_min()
        {
            // These defaults cover the whole sbyte range.
            default_min = -128;
            default_max = 127;
        }

        //---------------------------------------------------------
        [return: MarshalAs(UnmanagedType.U1)]
        public override Boolean MatchesPacket(ref SV_Data_Message Message, byte message_offset)
        {
            // Only the pending Next value is compared, never the committed Last value.
            SByte TestVal = Message.FromPacket<sbyte>(message_offset);
            return TestVal == The_Next_Value;
        }

        //---------------------------------------------------------
        public override void ToPacket(ref SV_Data_Message Message, byte message_offset, Datum_Value_Enum which)
        {
            // Enum values other than Last_Value and Next_Value write nothing to the message.
            switch (which)
            {
                case Datum_Value_Enum.Last_Value:
                    Message.ToPacket<sbyte>(The_Last_Value, message_offset);
                    break;

                case Datum_Value_Enum.Next_Value:
                    Message.ToPacket<sbyte>(The_Next_Value, message_offset);
                    break;
            }
        }

        //---------------------------------------------------------
        public override void FromBytes(Byte[] ByteArray, ushort Offset)
        {
            // In the default unchecked context the cast reinterprets the raw byte, so 0xFF becomes
            // -1. The value then goes through the setter's range check.
            Next_Value = (sbyte)ByteArray[Offset];
        }

        //---------------------------------------------------------
        public override void ToBytes(Byte[] ByteArray, ushort Offset, Datum_Value_Enum which)
        {
            switch (which)
            {
                case Datum_Value_Enum.Last_Value:
                    // This mirrors FromBytes: -1 is written as 255.
                    ByteArray[Offset] = (byte)The_Last_Value;
                    break;

                case Datum_Value_Enum.Next_Value:
                    ByteArray[Offset] = (byte)The_Next_Value;
                    break;
            }
        }


        //---------------------------------------------------------
        public override void generate_ErrorMessage_Generic()
        {
            StringBuilder MessageBuilder = new StringBuilder();
            // The limits are read when this method is called, so the message reflects the current
            // Min_Value() and Max_Value().
            MessageBuilder.AppendFormat("Range is {0} to {1}", Min_Value(), Max_Value());
            Error_Message_Generic = MessageBuilder.ToString();
        }

        //---------------------------------------------------------
        [return: MarshalAs(UnmanagedType.U1)]
        public override Boolean FromString(String InputString)
        {
            sbyte ConvertedInput = 0;
            // When parsing fails, Next_Value is left alone and the warning goes to
            // Last_Error_Message_Value. A parseable value outside the limits is still stored and
            // returns true, with NextValid false.
            if (ConvertStringTo(InputString, ref ConvertedInput, ref Last_Error_Message_Value))
            {
                Next_Value = ConvertedInput;
                return true;
            }
            return false;
        }

        //---------------------------------------------------------
        [return: MarshalAs(UnmanagedType.U1)]
        public override Boolean ConvertStringTo(String InputString, ref sbyte ConvertedInput, ref String Warning)
        {
            // TryParse also fails for numbers outside -128 to 127, so "200" gets the "is not a
            // number" warning rather than a range message.
            if (sbyte.TryParse(InputString, out ConvertedInput))
                return true;
            Warning = String.Format("\"{0}\" is not a number.  {1}", InputString, Error_Message_Generic);
            return false;
        }

        //---------------------------------------------------------
        public override string ToString(Datum_Value_Enum which)
        {
            switch (which)
            {
                case Datum_Value_Enum.Last_Value:
                    return The_Last_Value.ToString();

                case Datum_Value_Enum.Next_Value:
                    return The_Next_Value.ToString();

                default:
                    throw new System.ApplicationException("Invalid Enum value in ToString()");
            }
        }

        //---------------------------------------------------------
        public override string ToString(Datum_Value_Enum which, string format) {
            switch (which) {
                case Datum_Value_Enum.Last_Value:
                    return The_Last_Value.ToString(format);

                case Datum_Value_Enum.Next_Value:
                    return The_Next_Value.ToString(format);

                default:
                    throw new System.ApplicationException("Invalid Enum value in ToString()");
            }

        }

        //---------------------------------------------------------
        [return: MarshalAs(UnmanagedType.U1)]
        public override Boolean IsInRange(String InputString, ref String Error_Message)
        {
            sbyte Converted_Input = 0;
            // A parse failure returns the parse warning through Error_Message, and the range check
            // is skipped.
            if (ConvertStringTo(InputString, ref Converted_Input, ref Error_Message))
            {
                return IsInRange(Converted_Input, ref Error_Message);
            }
            return false;
        }


        //---------------------------------------------------------
        [return: MarshalAs(UnmanagedType.U1)]
        public override Boolean IsInRange(sbyte val, ref String Error_Message)
        {
            StringBuilder MessageBuilder = new StringBuilder();

            // The maximum is checked before the minimum. Limits that come from delegates can
            // change, so the generic text is rebuilt for them; fixed limits reuse the stored text.
            if (val > Max_Value())
            {
                if (max_min_init_status == Max_Min_Init_Enum.Delegates)
                    generate_ErrorMessage_Generic();
                MessageBuilder.AppendFormat("{0} exceeds Max.  {1}", val, Error_Message_Generic);
                Error_Message = MessageBuilder.ToString();
                return false;
            }

            if (val < Min_Value())
            {
                if (max_min_init_status == Max_Min_Init_Enum.Delegates)
                    generate_ErrorMessage_Generic();
                MessageBuilder.AppendFormat("{0} exceeds Min.  {1}", val, Error_Message_Generic);
                Error_Message = MessageBuilder.ToString();
                return false;
            }
            // The message is cleared on success, so callers are not left with a stale error.
            Error_Message = "";
            return true;
        }

        //---------------------------------------------------------
        [return: MarshalAs(UnmanagedType.U1)]
        public override Boolean IsInRange(sbyte val)
        {
             // Both bounds are inclusive, and no message is built. Example: with limits -10 to 10,
             // the values -10 and 10 pass and 11 fails.
             return val <= Max_Value() && val >= Min_Value();
        }

        //---------------------------------------------------------
        public override bool IsEqual(Datum_Convert_Interface Other)
        {
            // Other must be an SByteDatumBase, otherwise the cast throws InvalidCastException.
            // Both values are read through their property getters.
            return (Address == Other.Address &&
                    Last_Value == ((SByteDatumBase)Other).Last_Value &&
                    Next_Value == ((SByteDatumBase)Other).Next_Value);
        }

        //---------------------------------------------------------
        public override unsafe void Commit_postpone(Boolean* changed)
        {
            // The result is reported as unchanged only when both the value and the validity flag
            // already match. This method raises no event.
            sbyte Value = The_Next_Value;
            if (The_Last_Value == Value && LastValid == NextValid)
            {
                *changed = false;
            }
            else
            {
                The_Last_Value = Value;
                LastValid = NextValid;
                *changed = true;
            }
        }

        //---------------------------------------------------------
        public override unsafe void Revert_postpone(Boolean* changed)
        {
            // This is the mirror of Commit_postpone: the committed value and its validity
            // overwrite the pending ones.
            sbyte Value = The_Last_Value;
            if (The_Next_Value == Value && NextValid == LastValid)
            {
                *changed = false;
            }
            else
            {
                The_Next_Value = Value;
                NextValid = LastValid;
                *changed = true;
            }
        }


        //---------------------------------------------------------
        public Object CopyAsSByteDatum()
        {
            SByte_Datum clone;
            // With delegate limits, the Min_Value and Max_Value methods are passed as delegates,
            // so the copy follows the same live limits. Otherwise the copy takes the fixed default
            // limits.
            if (max_min_init_status == Max_Min_Init_Enum.Delegates)
            {
                clone = new SByte_Datum(this.Name, this.Address, this.Min_Value, this.Max_Value, this.Read_Only);
            }
            else
            {
                clone = new SByte_Datum(this.Name, this.Address, this.default_min, this.default_max, this.Read_Only);
            }
            // Setting this datum's Last value as the copy's Next value and then calling Commit
            // makes it the copy's committed value. The copy's Next value is then set to this
            // datum's Next value, so both values match the source.
            clone.Next_Value = this.Last_Value;
            clone.Commit();
            clone.Next_Value = this.Next_Value;
            return clone;
        }
    }
}
