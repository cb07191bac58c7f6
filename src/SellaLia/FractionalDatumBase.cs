using System;
using System.Runtime.InteropServices;

namespace SellaLia
{
    // Designed to convert a Decimal value into its corresponding byte-value 
    // the way QuaveVik expects, interpret those bytes, and return the 
    // Decimal element from those bytes.
    // Thus it adds the capability of Scaling decimal values into interpretation
    // of their constituent byte-values.
    public abstract class FractionalDatumBase : DoubleDatum
    {
        //-------------------------------------------------------------------------------
        protected Fraction_Format_Enum fractional_digits;
        /// <summary>
        /// Ten raised to the digit count, so two digits give 100; it is set only by
        /// Set_fractional_digits.
        /// </summary>
        protected UInt32               divisor;

        //-------------------------------------------------------------------------
        protected virtual void Set_fractional_digits()
        {
            // Math.Pow returns a double that is cast to uint, so three digits give exactly 1000.
            this.divisor = (uint)Math.Pow(10, (uint)fractional_digits);
        }

        //-------------------------------------------------------------------------
        protected override void Max_Min_Initialize()
        {
            Set_fractional_digits();
            base.Max_Min_Initialize();
        }

        //-------------------------------------------------------------------------
        // The base constructor works the limits out before fractional_digits is set: they are worked out again.
        public FractionalDatumBase(string Name1, ValueType Address1, Fraction_Format_Enum digits, bool Read_Only1)
            : base(Name1, Address1, Read_Only1)
        {
            fractional_digits = digits;
            Initialize_Max_Min();
        }

        /// <summary>
        /// Takes fixed limits as doubles, which go to the base constructor and are checked again
        /// once the digit count is known.
        /// </summary>
        public FractionalDatumBase(string Name1, ValueType Address1, Fraction_Format_Enum digits, double min, double max, bool Read_Only1)
            : base(Name1, Address1, min, max, Read_Only1)
        {
            fractional_digits = digits;
            Initialize_Max_Min();
        }

        /// <summary>
        /// Takes limits from delegates; CopyAsUDWord_F_Datum and CopyAsSDWord_F_Datum pass
        /// Min_Value and Max_Value through this overload when the status is Delegates.
        /// </summary>
        public FractionalDatumBase(string Name1, ValueType Address1, Fraction_Format_Enum digits, Get_Limit_Delegate min, Get_Limit_Delegate max, bool Read_Only1)
            : base(Name1, Address1, min, max, Read_Only1)
        {
            fractional_digits = digits;
            Initialize_Max_Min();
        }

        //-------------------------------------------------------------------------
        public virtual string ToString(double value)
        {
            // Uses fixed-point format with the digit count, so 3.14159 with two digits gives
            // "3.14".
            return value.ToString("F" + (byte)fractional_digits);
        }

        //-------------------------------------------------------------------------
        public override string ToString(Datum_Value_Enum which)
        {
            switch (which)
            {
                case Datum_Value_Enum.Last_Value:
                    return ToString(The_Last_Value);

                case Datum_Value_Enum.Next_Value:
                    return ToString(The_Next_Value);
            }
            // Reached for any enum value other than Last_Value and Next_Value.
            throw new System.ApplicationException("Invalid Enum value in ToString()");
        }

        //---------------------------------------------------------
        public override string ToString(Datum_Value_Enum which, string format)
        {
            // The format argument is ignored; the digit count alone decides how the value is
            // written.
            return ToString(which);
        }


        //-------------------------------------------------------------------------
        [return: MarshalAs(UnmanagedType.U1)]
        protected override Boolean max_min_in_range_of()
        {
            // With no limits set there is nothing to check, so the limits count as in range.
            if (max_min_init_status == Max_Min_Init_Enum.None)
                return true;

            // The representable range is raw 0 to UInt32.MaxValue decoded; with two digits that is
            // 0 to 42949672.95.
            double min_allowed = toDouble(0);
            double max_allowed = toDouble(UInt32.MaxValue);

            // Both limits must lie inside the representable range, and the maximum must not be
            // below the minimum.
            if (Max_Value() <= max_allowed && Min_Value() >= min_allowed && Max_Value() >= min_allowed && Min_Value() <= max_allowed && Max_Value() >= Min_Value())
                return true;

            return false;
        }

        //-------------------------------------------------------------------------
        public override void set_defaults_max_min()
        {
            // The defaults span the whole representable range, so they depend on the divisor
            // already being set.
            default_min = toDouble(0);
            default_max = toDouble(UInt32.MaxValue);
        }

        //-------------------------------------------------------------------------
        public override Byte Data_Size
        {
            get
            {
                // Four bytes match the UInt32 used by every packet and byte-array method here.
                return 4;
            }
        }

        //-------------------------------------------------------------------------
        public virtual byte Fract_digits
        {
            get
            {
                return (byte)fractional_digits;
            }
        }


        //-------------------------------------------------------------------------
        public override Boolean DidChange
        {
            get
            {
                // Both values were rounded by their setters, so differences past the kept digits
                // cannot show up here.
                if (The_Next_Value != The_Last_Value)
                {
                    return true;
                }
                return false;
            }
        }

        //-------------------------------------------------------------------------
        public override double Next_Value
        {
            set
            {
                // Rounding first means 1.234 and 1.23 with two digits store the same value and
                // raise no change.
                value = Math.Round(value, (byte)fractional_digits);
                // The value is stored even when out of range; NextValid records the check and the
                // message goes into Last_Error_Message_Value.
                Boolean val_ok = IsInRange(value, ref Last_Error_Message_Value);

                // The event fires only when the rounded value or its validity changes, so
                // assigning the same value again is silent.
                if (The_Next_Value != value || NextValid != val_ok)
                {
                    The_Next_Value = value;
                    NextValid = val_ok;
                    raise_Next_Changed(this);
                }
            }
        }
        //-------------------------------------------------------------------------
        public override double Last_Value
        {
            set
            {
                // The last value is always stored and its validity rechecked.
                double val = Math.Round(value, (byte)fractional_digits);
                The_Last_Value = val;
                LastValid = IsInRange(val);
                // Raises the next-changed event when the two values now differ, because that
                // changes what DidChange reports.
                if (The_Next_Value != The_Last_Value)
                    raise_Next_Changed(this);
            }
        }

        //-------------------------------------------------------------------------
        public override void generate_ErrorMessage_Generic()
        {
            System.Text.StringBuilder MessageBuilder = new System.Text.StringBuilder();
            // The limits are written with the digit count, for example "Range is 0.00 to
            // 42949672.95" for two digits at the defaults.
            MessageBuilder.AppendFormat("Range is {0} to {1}", ToString(Min_Value()), ToString(Max_Value()));
            Error_Message_Generic = MessageBuilder.ToString();
        }

        //-------------------------------------------------------------------------
        public virtual UInt32 fromDouble(double value)
        {
            // Scales by the divisor and rounds to the nearest whole number, so 12.34 with two
            // digits becomes 1234.
            return (uint)Math.Round(this.divisor * value);
        }

        //-------------------------------------------------------------------------
        public virtual double toDouble(UInt32 value)
        {
            uint Divisor = this.divisor;
            // The whole part comes from integer division so it stays exact; only the remainder
            // passes through floating point.
            uint WholeNumber = value / Divisor;
            // Raw 1234 with divisor 100 gives a whole part of 12 and a fraction of 34 / 100 =
            // 0.34.
            double Fraction = (Convert.ToDouble(value % Divisor) / Convert.ToDouble(this.divisor));
            // Adding 12 and 0.34 may leave floating-point noise, so the sum is rounded back to the
            // digit count, giving 12.34.
            double Product = Math.Round(Convert.ToDouble(WholeNumber) + Fraction, (byte)fractional_digits);
            return Product;
        }

        //-------------------------------------------------------------------------
        public override void FromPacket(ref SV_Data_Message Message, byte message_offset)
        {
            // Assigns through the Next_Value setter, so the decoded value is rounded,
            // range-checked and raises the event like any other assignment.
            Next_Value = toDouble(Message.FromPacket<UInt32>(message_offset));
        }

        //-------------------------------------------------------------------------
        [return: MarshalAs(UnmanagedType.U1)]
        public override Boolean MatchesPacket(ref SV_Data_Message Message, byte message_offset)
        {
            // Decodes the word the same way as FromPacket, but only compares it with the next
            // value and changes nothing.
            double TestValue = toDouble(Message.FromPacket<UInt32>(message_offset));
            if (TestValue == The_Next_Value)
                return true;
            else
                return false;
        }

        //-------------------------------------------------------------------------
        public override void ToPacket(ref SV_Data_Message Message, byte message_offset, Datum_Value_Enum which)
        {
            switch (which)
            {
                case Datum_Value_Enum.Last_Value:
                    // The Last_Value and Next_Value getters come from the base class, and any
                    // other enum value writes nothing.
                    Message.ToPacket<UInt32>(fromDouble(Last_Value), message_offset);
                    break;

                case Datum_Value_Enum.Next_Value:
                    Message.ToPacket<UInt32>(fromDouble(Next_Value), message_offset);
                    break;
            }
        }

        //-------------------------------------------------------------------------
        public override void FromBytes(byte[] ByteArray, UInt16 Offset)
        {
            // BitConverter reads the four bytes in the machine's byte order, and ToBytes writes
            // them back in that same order.
            Next_Value = toDouble(BitConverter.ToUInt32(ByteArray, Offset));
        }

        //-------------------------------------------------------------------------
        public override void ToBytes(byte[] ByteArray, UInt16 Offset, Datum_Value_Enum which)
        {
            switch (which)
            {
                case Datum_Value_Enum.Last_Value:
                    BitConverter.GetBytes(fromDouble(Last_Value)).CopyTo(ByteArray, Offset);
                    break;

                case Datum_Value_Enum.Next_Value:
                    BitConverter.GetBytes(fromDouble(Next_Value)).CopyTo(ByteArray, Offset);
                    break;
            }
        }


        //-------------------------------------------------------------------------
        [return: MarshalAs(UnmanagedType.U1)]
        public override Boolean IsEqual(Datum_Convert_Interface Other)
        {
            // Other is cast without a check, so it must be a FractionalDatumBase, and a cast
            // failure ends the comparison with an exception.
            return (Address == Other.Address
                        && Fract_digits == ((FractionalDatumBase)Other).Fract_digits
                        && Next_Value == ((FractionalDatumBase)Other).Next_Value
                        && Last_Value == ((FractionalDatumBase)Other).Last_Value
                        );
        }


        //-------------------------------------------------------------------------
        public Object CopyAsUDWord_F_Datum()
        {
            UDWord_F_Datum clone;
            // Delegate limits are passed on as the methods themselves, so the clone keeps
            // following them; otherwise the current default limit values are copied.
            if (max_min_init_status == Max_Min_Init_Enum.Delegates)
            {
                clone = new UDWord_F_Datum(Name, Address, fractional_digits, Min_Value, Max_Value, Read_Only);
            }
            else
            {
                clone = new UDWord_F_Datum(Name, Address, fractional_digits, default_min, default_max, Read_Only);
            }

            // State is copied straight into the fields, bypassing the setters, so the clone gets
            // no rounding, no range check and no change event.
            clone.The_Next_Value = The_Next_Value;
            clone.The_Last_Value = The_Last_Value;
            clone.NextValid = NextValid;
            clone.LastValid = LastValid;

            return clone;
        }

        //-------------------------------------------------------------------------
        public Object CopyAsSDWord_F_Datum()
        {
            SDWord_F_Datum clone;
            // Same as CopyAsUDWord_F_Datum except that it builds an SDWord_F_Datum.
            if (max_min_init_status == Max_Min_Init_Enum.Delegates)
            {
                clone = new SDWord_F_Datum(Name, Address, fractional_digits, Min_Value, Max_Value, Read_Only);
            }
            else
            {
                clone = new SDWord_F_Datum(Name, Address, fractional_digits, default_min, default_max, Read_Only);
            }

            clone.The_Next_Value = The_Next_Value;
            clone.The_Last_Value = The_Last_Value;
            clone.NextValid = NextValid;
            clone.LastValid = LastValid;

            return clone;
        }
    }
}
