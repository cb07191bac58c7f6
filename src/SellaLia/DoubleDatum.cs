/*
 * Stores a double value as a pending Next value and a committed Last value, each with its own
 * validity flag. The limits come from the Min_Value and Max_Value delegates. Values arrive from
 * strings or packets through the Next_Value setter, which checks the range and raises
 * Next_Changed. Commit_postpone copies Next into Last, Revert_postpone copies Last back into Next,
 * and ToString and ToPacket read either one.
 */
using System;
using System.Text;

namespace SellaLia
{
    public abstract class DoubleDatum : DatumBase
    {
        /// <summary>
        /// The constructors' limit check never rejects anything for this type, so any min and max
        /// pair is accepted.
        /// </summary>
        protected override bool max_min_in_range_of()
        {
            return true;
        }

        public virtual double Next_Value
        {
            get
            {
                return this.The_Next_Value;
            }
            // Out-of-range values are still stored, with NextValid false. For example, with limits
            // 0 to 10, setting 12 stores 12, clears NextValid and leaves "12 exceeds Max.  Range
            // is 0 to 10" in Last_Error_Message_Value.
            set
            {
                bool valid = this.IsInRange(value, ref this.Last_Error_Message_Value);
                // Nothing happens and no event is raised when neither the value nor its validity
                // changed.
                if (this.The_Next_Value == value && this.NextValid == valid)
                    return;
                this.The_Next_Value = value;
                this.NextValid = valid;
                this.raise_Next_Changed(this);
            }
        }

        public virtual double Last_Value
        {
            get
            {
                return this.The_Last_Value;
            }
            // Always stores the value without error text. The event is raised only when the new
            // Last value differs from the current Next value.
            set
            {
                this.LastValid = this.IsInRange(value);
                this.The_Last_Value = value;
                if (this.The_Next_Value == value)
                    return;
                this.raise_Next_Changed(this);
            }
        }


        /// <summary>
        /// With no limits given, the range is the full double range, so every ordinary number
        /// counts as valid.
        /// </summary>
        public override void set_defaults_max_min()
        {
            this.default_min = double.MinValue;
            this.default_max = double.MaxValue;
        }

        public DoubleDatum(string Name1, bool Read_Only1)
            : base(Name1, Read_Only1)
        {
        }

        public DoubleDatum(string Name1, ValueType Address1, bool Read_Only1)
            : base(Name1, Address1, Read_Only1)
        {
        }

        public DoubleDatum(string Name1, double min, double max, bool Read_Only1)
            : base(Name1, min, max, Read_Only1)
        {
        }

        public DoubleDatum(string Name1, ValueType Address1, double min, double max, bool Read_Only1)
            : base(Name1, Address1, min, max, Read_Only1)
        {
        }

        public DoubleDatum(string Name1, DatumBase.Get_Limit_Delegate min, DatumBase.Get_Limit_Delegate max, bool Read_Only1)
            : base(Name1, min, max, Read_Only1)
        {
        }

        public DoubleDatum(string Name1, ValueType Address1, DatumBase.Get_Limit_Delegate min, DatumBase.Get_Limit_Delegate max, bool Read_Only1)
            : base(Name1, Address1, min, max, Read_Only1)
        {
        }

        // Datum_Convert_Interface implementation

        public override void FromPacket(ref SV_Data_Message Message, byte message_offset)
        {
            // Goes through the Next_Value setter, so a packet value gets the same range check and
            // change event as a typed one.
            Next_Value = Message.FromPacket<double>(message_offset);

        }

        /// <summary>
        /// Compares only against the pending Next value, not the Last value.
        /// </summary>
        public override bool MatchesPacket(ref SV_Data_Message Message, byte message_offset)
        {
            double value = Message.FromPacket<double>(message_offset);
            if (value == The_Next_Value)
                return true;
            return false;
        }

        public override void ToPacket(ref SV_Data_Message Message, byte message_offset, Datum_Value_Enum which)
        {
            // Any other enum value writes nothing to the packet.
            switch (which)
            {
                case Datum_Value_Enum.Last_Value:
                    Message.ToPacket<double>(The_Last_Value, message_offset);
                    break;
                case Datum_Value_Enum.Next_Value:
                    Message.ToPacket<double>(The_Next_Value, message_offset);
                    break;
            }
        }

        public override void generate_ErrorMessage_Generic()
        {
            StringBuilder newMessage = new StringBuilder();
            // Calls the limit delegates, so the text shows the limits as they are at the moment it
            // is built.
            newMessage.AppendFormat("Range is {0} to {1}", Min_Value(), Max_Value());
            Error_Message_Generic = newMessage.ToString();
        }

        public override bool FromString(string InputString)
        {
            double newVal = 0;
            // Succeeds for any parsable number, even one out of range. In that case the setter
            // leaves NextValid false and fills the error message.
            if (ConvertStringTo(InputString, ref newVal, ref Last_Error_Message_Value) == true)
            {
                Next_Value = newVal;
                return true;
            }
            else
                return false;
        }

        public override bool ConvertStringTo(string InputString, ref double ConvertedInput, ref string Warning)
        {
            // double.TryParse uses the current culture. On failure the warning quotes the input
            // and appends the generic range text.
            if (double.TryParse(InputString, out ConvertedInput))
                return true;
            Warning = String.Format("\"{0}\" is not a number.  {1}", InputString, Error_Message_Generic);
            return false;
        }

        public override string ToString(Datum_Value_Enum which)
        {
            switch (which)
            {
                case Datum_Value_Enum.Last_Value:
                    return ((double)this.The_Last_Value).ToString();

                case Datum_Value_Enum.Next_Value:
                    return ((double)this.The_Next_Value).ToString();
            }
            // Reached only for enum values other than Last_Value and Next_Value.
            throw new ApplicationException("Invalid Enum value in ToString()");
        }

        public override string ToString(Datum_Value_Enum which, string format)
        {
            switch (which)
            {
                case Datum_Value_Enum.Last_Value:
                    return ((double)this.The_Last_Value).ToString(format);

                case Datum_Value_Enum.Next_Value:
                    return ((double)this.The_Next_Value).ToString(format);
            }
            throw new ApplicationException("Invalid Enum value in ToString()");
        }

        public override bool IsInRange(string InputString, ref string Error_Message)
        {
            double converted = 0;
            // A parse failure leaves the parse warning in Error_Message. Otherwise the range check
            // overwrites it.
            if (this.ConvertStringTo(InputString, ref converted, ref Error_Message))
                return this.IsInRange(converted, ref Error_Message);
            return false;
        }

        public override bool IsInRange(double val, ref string Error_Message)
        {

            StringBuilder newMessage = new StringBuilder();

            if (val > Max_Value())
            {
                // Delegate limits can differ from those in the stored generic text, so the text is
                // rebuilt before it is quoted.
                if (max_min_init_status == DatumBase.Max_Min_Init_Enum.Delegates)
                    generate_ErrorMessage_Generic();
                newMessage.AppendFormat("{0} exceeds Max.  {1}", val, Error_Message_Generic);
                Error_Message = newMessage.ToString();
                return false;
            }
            if (val < Min_Value())
            {
                if (max_min_init_status == DatumBase.Max_Min_Init_Enum.Delegates)
                    generate_ErrorMessage_Generic();
                newMessage.AppendFormat("{0} exceeds Min.  {1}", val, Error_Message_Generic);
                Error_Message = newMessage.ToString();
                return false;
            }
            // A value within the limits clears any earlier message.
            Error_Message = "";
            return true;
        }

        public override bool IsInRange(double val)
        {
            // Both limits are inclusive, so a value equal to Max or Min is in range.
            return val <= Max_Value() && val >= Min_Value();

        }

        public override bool IsEqual(Datum_Convert_Interface Other)
        {
            // Casts Other to DoubleDatum without checking its type. The validity flags take no
            // part in the comparison.
            return Address == Other.Address && this.Last_Value == ((DoubleDatum) Other).Last_Value && this.Next_Value == ((DoubleDatum) Other).Next_Value;
        }

        public override unsafe void Commit_postpone(bool* changed)
        {
            double temp = The_Next_Value;
            // Reports a change if either the value or its validity differs. Last then takes both
            // from Next, so a pending invalid value becomes an invalid Last.
            if (The_Last_Value == temp && LastValid == NextValid)
                *changed = false;
            else
            {
                The_Last_Value = temp;
                LastValid = NextValid;
                *changed = true;
            }
        }

        public override unsafe void Revert_postpone(bool* changed)
        {
            double temp = The_Last_Value;
            // The mirror image of Commit_postpone: Next and its validity are reset from Last, and
            // changed tells whether anything differed.
            if (The_Next_Value == temp && NextValid == LastValid)
                *changed = false;
            else
            {
                The_Next_Value = temp;
                NextValid = LastValid;
                *changed = true;
            }
        }
    }
}
