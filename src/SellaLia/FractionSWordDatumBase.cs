using System;
using System.Text;
using System.Runtime.InteropServices;

namespace SellaLia
{
    public abstract partial class FractionSWordDatumBase : DoubleDatum
    {
        /// <summary>
        /// Its numeric value is both the exponent for divisor and the precision of the F format
        /// used by ToString.
        /// </summary>
        protected Fraction_Format_Enum fractional_digits;
        protected short divisor;

        protected virtual void Set_fractional_digits()
        {
            // With 2 digits, Math.Pow gives 100.0, which is narrowed through int to 100.
            divisor = (short)((int)Math.Pow(10.0, (byte)fractional_digits));
        }

        protected override void Max_Min_Initialize()
        {
            Set_fractional_digits();
            base.Max_Min_Initialize();
        }

        // The base constructor works the limits out before fractional_digits is set: they are worked out again.
        public FractionSWordDatumBase(string Name1, ValueType Address1, Fraction_Format_Enum digits, bool Read_Only1)
            : base(Name1, Address1, Read_Only1)
        {
            fractional_digits = digits;
            Initialize_Max_Min();
        }

        public FractionSWordDatumBase(string Name1, ValueType Address1, Fraction_Format_Enum digits, double min, double max, bool Read_Only1)
            : base(Name1, Address1, min, max, Read_Only1)
        {
            fractional_digits = digits;
            Initialize_Max_Min();
        }

        public FractionSWordDatumBase(string Name1, ValueType Address1, Fraction_Format_Enum digits, Get_Limit_Delegate min, Get_Limit_Delegate max, bool Read_Only1)
            : base(Name1, Address1, min, max, Read_Only1)
        {
            fractional_digits = digits;
            Initialize_Max_Min();
        }

        public virtual string ToString(double value)
        {
            // The F format in the current culture: with 2 digits, 1.5 prints as 1.50.
            return (value.ToString("F" + (byte)fractional_digits));
        }

        public override string ToString(Datum_Value_Enum which)
        {
            switch (which)
            {
                case Datum_Value_Enum.Last_Value:
                    {
                        return (ToString(The_Last_Value));
                    }
                case Datum_Value_Enum.Next_Value:
                    {
                        return (ToString(The_Next_Value));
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

        [return: MarshalAs(UnmanagedType.U1)]
        protected override bool max_min_in_range_of()
        {
            double min_allowed;
            double max_allowed;

            if (max_min_init_status == Max_Min_Init_Enum.None)
            {
                return ((bool)true);
            }
            // These are the decoded ends of the short range, -327.68 and 327.67 with 2 digits. The
            // limits must lie within them and the maximum must not be below the minimum.
            min_allowed = toDouble(-32768);
            max_allowed = toDouble(32767);
            if ((Max_Value() > max_allowed) || (Min_Value() < min_allowed) || (Max_Value() < min_allowed)
                || (Min_Value() > max_allowed) || (Max_Value() < Min_Value()))
            {
                return ((bool)false);
            }
            return ((bool)true);
        }

        public override void set_defaults_max_min()
        {
            default_min = toDouble(-32768);
            default_max = toDouble(32767);
        }

        /// <summary>
        /// Two bytes on the wire and in byte arrays.
        /// </summary>
        public override byte Data_Size
        {
            get { return ((byte)0x02); }
        }

        public virtual byte Fract_digits
        {
            get { return ((byte)fractional_digits); }
        }

        /// <summary>
        /// Compares values only, not validity flags.
        /// </summary>
        public override bool DidChange
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get { return (The_Next_Value != The_Last_Value); }
        }

        public override double Next_Value
        {
            set
            {
                bool valid;

                // With 2 digits 1.234 becomes 1.23. An out-of-range value is stored anyway with
                // NextValid false and the reason in Last_Error_Message_Value, and notification
                // fires only on a change of value or validity.
                value = Math.Round(value, (int)fractional_digits);
                valid = IsInRange(value, ref Last_Error_Message_Value);
                if ((The_Next_Value != value) || (NextValid != valid))
                {
                    The_Next_Value = value;
                    NextValid = valid;
                    this.raise_Next_Changed(this);
                }
            }
        }

        public override double Last_Value
        {
            set
            {
                double rounded;

                // Validity uses the range check that builds no message, and notification fires
                // when the new Last differs from Next.
                rounded = Math.Round(value, (int)fractional_digits);
                The_Last_Value = rounded;
                LastValid = IsInRange(rounded);
                if (The_Next_Value != The_Last_Value)
                {
                    this.raise_Next_Changed(this);
                }
            }
        }

        public override void generate_ErrorMessage_Generic()
        {
            StringBuilder ErrMsg = new StringBuilder();

            // With the default limits and 2 digits: Range is -327.68 to 327.67.
            ErrMsg.AppendFormat("Range is {0} to {1}", ToString(Min_Value()), ToString(Max_Value()));

            Error_Message_Generic = ErrMsg.ToString();
        }

        public virtual short fromDouble(double value)
        {
            // With divisor 100, 1.25 becomes 125 and -1.25 becomes -125.
            return ((short)((int)Math.Round(divisor * value)));
        }

        public virtual double toDouble(short value)
        {
            short whole_part;
            short fraction_part;
            double fraction;

            // Division and remainder truncate toward zero: -125 gives whole -1 and fraction -25,
            // and -1 plus -0.25 is -1.25.
            whole_part = (short)(value / divisor);
            fraction_part = (short)(value % divisor);
            fraction = Convert.ToDouble(fraction_part) / Convert.ToDouble(divisor);
            return (Math.Round(Convert.ToDouble(whole_part) + fraction, (int)fractional_digits));
        }

        public override void FromPacket(ref SV_Data_Message Message, byte message_offset)
        {
            // Goes through the Next_Value setter, so rounding, the range check and notification
            // apply.
            Next_Value = toDouble(Message.FromPacket<short>(message_offset));
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public override bool MatchesPacket(ref SV_Data_Message Message, byte message_offset)
        {
            double temp;

            // Exact double equality; both sides have been through Math.Round to fractional_digits.
            temp = toDouble(Message.FromPacket<short>(message_offset));
            if (temp == The_Next_Value)
            {
                return (bool)true;
            }
            return (bool)false;
        }

        public override void ToPacket(ref SV_Data_Message Message, byte message_offset, Datum_Value_Enum which)
        {
            // An unrecognized which writes nothing.
            switch (which)
            {
                case Datum_Value_Enum.Last_Value:
                    {
                        Message.ToPacket<short>(fromDouble(Last_Value), message_offset);
                        break;
                    }
                case Datum_Value_Enum.Next_Value:
                    {
                        Message.ToPacket<short>(fromDouble(Next_Value), message_offset);
                        break;
                    }
                default:
                    {
                        break;
                    }
            }
        }

        public override void FromBytes(byte[] ByteArray, ushort Offset)
        {
            // BitConverter reads two bytes starting at Offset in the machine's byte order, so
            // Offset plus 1 must be inside the array.
            Next_Value = toDouble(BitConverter.ToInt16(ByteArray, Offset));
        }

        public override void ToBytes(byte[] ByteArray, ushort Offset, Datum_Value_Enum which)
        {
            switch (which)
            {
                case Datum_Value_Enum.Last_Value:
                    {
                        // GetBytes yields two bytes in machine byte order, and CopyTo throws if
                        // they do not fit at Offset.
                        BitConverter.GetBytes(fromDouble(Last_Value)).CopyTo(ByteArray, Offset);
                        break;
                    }
                case Datum_Value_Enum.Next_Value:
                    {
                        BitConverter.GetBytes(fromDouble(Next_Value)).CopyTo(ByteArray, Offset);
                        break;
                    }
            }
        }

        /// <summary>
        /// Other must be a FractionSWordDatumBase or a cast throws. Address, digit count and both
        /// values are compared, but limits and validity are not.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public override bool IsEqual(Datum_Convert_Interface Other)
        {
            return ((this.Address == ((DatumBase)Other).Address)
                        && (this.Fract_digits == ((FractionSWordDatumBase)Other).Fract_digits)
                        && (this.Next_Value == ((DoubleDatum)Other).Next_Value)
                        && (this.Last_Value == ((DoubleDatum)Other).Last_Value));
        }

        public object CreateSWordCopy()
        {
            SWord_F_Datum return_member;

            // Delegate limits are passed as this instance's bound Min_Value and Max_Value, so the
            // copy's limits keep following this original.
            if (max_min_init_status == Max_Min_Init_Enum.Delegates)
            {
                return_member = new SWord_F_Datum(Name, (ValueType)Address, fractional_digits, Min_Value, Max_Value, Read_Only);
            }
            else
            {
                return_member = new SWord_F_Datum(Name, (ValueType)Address, fractional_digits, default_min, default_max, Read_Only);
            }

            // A raw field copy that skips the setters' rounding, range check and event.
            return_member.The_Next_Value = The_Next_Value;
            return_member.The_Last_Value = The_Last_Value;
            return_member.NextValid = NextValid;
            return_member.LastValid = LastValid;

            return (return_member);
        }
    }
}
