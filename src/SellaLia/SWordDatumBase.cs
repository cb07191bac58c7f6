/*
 * Holds a signed 16-bit quantity as a pending next value and a committed last value, each with a
 * validity flag that comes from checking it against Min_Value and Max_Value. Input from strings,
 * byte arrays and packets goes through the Next_Value setter, which range-checks it and raises the
 * next-changed notification. Commit_postpone copies next into last, and Revert_postpone copies
 * last back into next. Output writes whichever copy Datum_Value_Enum selects. Range failures
 * become text built from the generic range message, which is rebuilt when the limits come from
 * delegates.
 */
using System;
using System.Text;
using System.Runtime.InteropServices;


namespace SellaLia
{
    /// <summary>
    /// Base type for holding a variable that is a signed 16 bit quantity.
    /// </summary>
    public abstract class SWordDatumBase : DatumBase_Int16
    {
        #region Implementation

        /// <summary>
        /// Always reports the configured limits as acceptable, so a min/max pair is never rejected
        /// for this type.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        protected override bool max_min_in_range_of()
        {
            return true;
        }

        #region Virtual_Methods

        public virtual short Next_Value
        {
            get
            {
                // return integer representation of the Value
                return The_Next_Value;
            }

            set
            {
                bool TempBool;
                // Passing Last_Error_Message_Value means every assignment overwrites it, with an
                // empty string when in range or the failure text otherwise, even when the value
                // itself is unchanged.
                TempBool = IsInRange(value, ref Last_Error_Message_Value);

                // Validity is compared as well as the value, because delegate limits can move and
                // make an unchanged value invalid. Writing 5 twice under fixed limits raises the
                // notification only once.
                if (The_Next_Value != value || NextValid != TempBool)
                {
                    The_Next_Value = value;
                    NextValid = TempBool;

                    raise_Next_Changed(this);
                }
            }
        }

        public virtual short Last_Value
        {
            get
            {
                // return integer representation of the Value
                return The_Last_Value;
            }
            // Unlike Next_Value, this leaves Last_Error_Message untouched.
            set
            {
                // put new value directly into the 'Last_Value'-- as justified below:
                // This 'Set' function is only called when there isn't any 'Next_Value' set in the bit item.
                // Basically, the only way that this function is used is when another 'variable' decides that
                // this variable is needing it's 'last' value retrieved.  For example if two bits decipher into
                // one C# bit, then when this 'last valued' bit is 'asked' what it's value is, it lets the other
                // bit influence it's value, and then returns that updated value.  Since there is no user attached to
                // this 'influence' the last value is all that matters.
                LastValid = IsInRange(value);
                The_Last_Value = value;
                // This compares against the pending next value, not the old last value, so
                // listeners hear about it whenever the pair ends up holding different values.
                if (The_Next_Value != value)
                {
                    raise_Next_Changed(this);
                }
            }
        }




        public override void set_defaults_max_min()
        {
            // These defaults cover the full short range, -32768 to 32767.
            default_min = Int16.MinValue;
            default_max = Int16.MaxValue;
        }


        #endregion Virtual_Methods

        /// <summary>
        /// The overload chosen determines the limits: none (type defaults), fixed min/max, or
        /// delegates queried on every check. An optional address is passed along.
        /// </summary>
        public SWordDatumBase(string Name1, [MarshalAs(UnmanagedType.U1)] bool Read_Only1)
            : base(Name1, Read_Only1)
        {
        }



        public SWordDatumBase(string Name1, ValueType Address1, [MarshalAs(UnmanagedType.U1)] bool Read_Only1)
            : base(Name1, Address1, Read_Only1)
        {
        }


        public SWordDatumBase(string Name1, short min, short max, [MarshalAs(UnmanagedType.U1)] bool Read_Only1)
            : base(Name1, min, max, Read_Only1)
        {
        }

        public SWordDatumBase(string Name1, ValueType Address1, short min, short max, [MarshalAs(UnmanagedType.U1)] bool Read_Only1)
            : base(Name1, Address1, min, max, Read_Only1)
        {
        }

        public SWordDatumBase(string Name1, Get_Limit_Delegate min, Get_Limit_Delegate max, [MarshalAs(UnmanagedType.U1)] bool Read_Only1)
            : base(Name1, min, max, Read_Only1)
        {
        }

        public SWordDatumBase(string Name1, ValueType Address1, Get_Limit_Delegate min, Get_Limit_Delegate max, [MarshalAs(UnmanagedType.U1)] bool Read_Only1)
            : base(Name1, Address1, min, max, Read_Only1)
        {
        }


        public override void FromPacket(ref SV_Data_Message Message, byte message_offset)
        {
            // Going through the property applies the range check and the notification. The last
            // value stays as it was until Commit.
            Next_Value = Message.FromPacket<Int16>(message_offset);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public override bool MatchesPacket(ref SV_Data_Message Message, byte message_offset)
        {
            Int16 Value;

            Value = Message.FromPacket<Int16>(message_offset);
            // Only the pending value is compared, and a difference in the last value does not
            // affect the result.
            return Value == The_Next_Value;
        }


        public override void ToPacket(ref SV_Data_Message Message, byte message_offset, Datum_Value_Enum which)
        {
            // Any other enum value writes nothing.
            switch( which )
            {
                case Datum_Value_Enum.Last_Value:
                    Message.ToPacket<Int16>(The_Last_Value, message_offset);
                    break;
                case Datum_Value_Enum.Next_Value:
                    Message.ToPacket<Int16>( The_Next_Value, message_offset);
                    break;
            }
        }

        public override void FromBytes(byte[] ByteArray, UInt16 Offset)
        {
            // Reads two bytes in platform byte order starting at Offset, and throws if fewer than
            // two bytes remain.
            Next_Value = BitConverter.ToInt16(ByteArray, Offset);
        }

        public override void ToBytes(byte[] ByteArray, UInt16 Offset, Datum_Value_Enum which)
        {
            switch (which)
            {
                case Datum_Value_Enum.Last_Value:
                    // GetBytes gives two bytes, and CopyTo throws if they do not fit at Offset.
                    BitConverter.GetBytes(The_Last_Value).CopyTo(ByteArray, Offset);
                    break;
                case Datum_Value_Enum.Next_Value:
                    BitConverter.GetBytes(The_Next_Value).CopyTo(ByteArray, Offset);
                    break;
            }
        }

        #region ErrorMessageValues
        public override void generate_ErrorMessage_Generic()
        {
            StringBuilder MessageBuilder = new StringBuilder();

            // With default limits this yields "Range is -32768 to 32767". With delegate limits the
            // text reflects the limits at the time of the call.
            MessageBuilder.AppendFormat("Range is {0} to {1}", Min_Value(), Max_Value());

            Error_Message_Generic = MessageBuilder.ToString();
        }
        #endregion ErrorMessageValues

        #region  ValueConversions


        [return: MarshalAs(UnmanagedType.U1)]
        public override bool FromString(string InputString)
        {
            Int16 Converted_Val = 0;

            // On parse failure Next_Value is kept and the warning goes to Last_Error_Message. On
            // success the value is stored and true is returned even if it is out of range, which
            // leaves NextValid false.
            if (ConvertStringTo(InputString, ref Converted_Val, ref Last_Error_Message_Value))
            {
                Next_Value = Converted_Val;
                return true;
            }

            return false;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public override bool ConvertStringTo(string InputString, ref Int16 ConvertedInput, ref string Warning)
        {
            // TryParse uses the current culture and rejects null and anything outside the short
            // range. For example, "40000" fails and gets the not-a-number message, and
            // ConvertedInput is set to 0.
            if (Int16.TryParse(InputString, out ConvertedInput))
            {
                return true;
            }
            Warning = String.Format("\"{0}\" is not a number.  {1}", InputString, Error_Message_Generic);
            return false;
        }

        public override string ToString(Datum_Value_Enum which)
        {
            switch (which)
            {
                case Datum_Value_Enum.Last_Value:
                    {
                        Int16 Value = The_Last_Value;

                        return Value.ToString();
                    }

                case Datum_Value_Enum.Next_Value:
                    {
                        Int16 Value = The_Next_Value;

                        return Value.ToString();
                    }

                default:
                    // This is reached only for enum values other than the two handled cases.
                    throw new ApplicationException("Invalid Enum value in ToString()");
            }

        }

        public override string ToString(Datum_Value_Enum which, string format)
        {
            switch (which)
            {
                case Datum_Value_Enum.Last_Value:
                    {
                        Int16 Value = The_Last_Value;

                        return Value.ToString(format);
                    }

                case Datum_Value_Enum.Next_Value:
                    {
                        Int16 Value = The_Next_Value;

                        return Value.ToString(format);
                    }

                default:
                    throw new ApplicationException("Invalid Enum value in ToString()");
            }

        }

        #endregion  ValueConversions


        [return: MarshalAs(UnmanagedType.U1)]
        public override bool IsInRange(string InputString, ref string Error_Message)
        {
            Int16 val = 0;

            // A parse failure returns its own message, and only parsed numbers reach the range
            // check.
            if (ConvertStringTo(InputString, ref val, ref Error_Message))
            {
                return IsInRange(val, ref Error_Message);
            }

            return false;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public override bool IsInRange(Int16 val, ref string Error_Message)
        {
            StringBuilder builder = new StringBuilder();

            if (val > Max_Value())
            {
                // Delegate limits may have changed since the generic message was built, so it is
                // rebuilt before use. For example, with max 100 and val 150 the result is "150
                // exceeds Max.  Range is 0 to 100".
                if (max_min_init_status == Max_Min_Init_Enum.Delegates)
                {
                    generate_ErrorMessage_Generic();
                }
                builder.AppendFormat("{0} exceeds Max.  {1}", val, Error_Message_Generic);
            }
            else if (val < Min_Value())
            {
                if (max_min_init_status == Max_Min_Init_Enum.Delegates)
                {
                    generate_ErrorMessage_Generic();
                }
                builder.AppendFormat("{0} exceeds Min.  {1}", val, Error_Message_Generic);
            }
            else
            {
                // return True if value is in range
                Error_Message = "";
                return true;
            }

            // If its not in range, then return false, and assign the error (for use later).
            Error_Message = builder.ToString();
            return false;
        }

        /// <summary>
        /// This variant produces no message and leaves Last_Error_Message alone.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public override bool IsInRange(Int16 val)
        {
            // return True if value is in range
            return !(val > Max_Value() || val < Min_Value());
        }


        #region Operators_members

        [return: MarshalAs(UnmanagedType.U1)]
        public override bool IsEqual(Datum_Convert_Interface Other)
        {
            // The casts throw InvalidCastException when Other is not an SWordDatumBase, so callers
            // must check the type first.
            return  
                Address == Other.Address && 
                Last_Value == ((SWordDatumBase)Other).Last_Value &&
                Next_Value == ((SWordDatumBase)Other).Next_Value;
        }

        #endregion Operator members

        public override unsafe void Commit_postpone(bool* changed)
        {
            // Skip the commit if we don't have to
            short cur_val = The_Next_Value;
            // When both value and validity already match, nothing is written and *changed reports
            // false, so the caller can skip announcing a commit.
            if ((The_Last_Value == cur_val) && (LastValid == NextValid))
            {
                *changed = false;
            }
            else
            {
                The_Last_Value = cur_val;
                LastValid = NextValid;
                *changed = true;
            }
        }


        public override unsafe void Revert_postpone(bool* changed)
        {
            // Skip the revert if we don't have to
            short cur_val = The_Last_Value;
            // This mirrors Commit_postpone in the other direction, restoring the pending value and
            // its validity from the committed pair.
            if ((The_Next_Value == cur_val) && (NextValid == LastValid))
            {
                *changed = false;
            }
            else
            {
                The_Next_Value = cur_val;
                NextValid = LastValid;
                *changed = true;
            }
        }



        /// <summary>
        /// Common method for Type creation.
        /// Only intended to be used in specific cases, should call 'Clone()' normally.
        /// </summary>
        /// <returns></returns>
        public object CopyAsSWordDatum()
        {
            short min, max;
            SWord_Datum NewCopy;

            // A delegate-limited copy receives the same delegate instances, so both objects follow
            // one set of limits. Otherwise the fixed default limits are copied.
            if (max_min_init_status == Max_Min_Init_Enum.Delegates)
                NewCopy = new SWord_Datum(Name, Address, Min_Value, Max_Value, Read_Only);
            else
            {
                max = default_max;
                min = default_min;             
                NewCopy = new SWord_Datum(Name, Address, min, max, Read_Only);
            }
                

            // Copy the *values*, something the Constructor can't do.
            NewCopy.Next_Value = this.Last_Value;
            // Commit moves the copied last value and its validity into place, and the next value
            // is assigned afterwards. For example, with last 3 and next 7, the copy gets next 3,
            // commits to last 3, then gets next 7.
            NewCopy.Commit();
            NewCopy.Next_Value = this.Next_Value;

            return NewCopy;

        }

        #endregion Implementation
    }
}
