using System;
using System.Text;
using System.Windows.Forms;
#if DEBUG
#else
#endif

namespace SellaLia
{
    public abstract class WordDatumBase : DatumBase_UInt16
    {
        protected override Boolean max_min_in_range_of()
        {
            return true;
        }
        
        #region Accessors
        virtual public UInt16 Next_Value
        {
            get { return The_Next_Value; }
            set
            {
                Boolean val_is_in_range = IsInRange(value, ref Last_Error_Message_Value);
 
                if ((The_Next_Value != value) || (NextValid != val_is_in_range))
                {
                    The_Next_Value = value;
                    NextValid = val_is_in_range;
                    raise_Next_Changed(this);
                }
            }
        }

        virtual public UInt16 Last_Value
        {
            get { return The_Last_Value; }
            set
            {
                LastValid = IsInRange(value);
                The_Last_Value = value;
                if (The_Next_Value != value)
                    raise_Next_Changed(this);
            }
        }
        #endregion --Accessors

        public override void set_defaults_max_min()
        {
            default_min = 0;
            default_max = UInt16.MaxValue;
        }

        #region Constructor

        public WordDatumBase(String Name1, Boolean Read_Only1)
            : base(Name1, Read_Only1)
        {
        }
        
        public WordDatumBase(String Name1, System.ValueType Address1, Boolean Read_Only1)
            : base(Name1, Address1, Read_Only1)
        {
        }
        
        public WordDatumBase(String Name1, UInt16 min, UInt16 max, Boolean Read_Only1)
            : base(Name1, min, max, Read_Only1)
        {
        }
        
        public WordDatumBase(String Name1, System.ValueType Address1, UInt16 min, UInt16 max, Boolean Read_Only1)
            : base(Name1, Address1, min, max, Read_Only1)
        {
        }
        
        public WordDatumBase(String Name1, Get_Limit_Delegate min, Get_Limit_Delegate max, Boolean Read_Only1)
            : base(Name1, min, max, Read_Only1)
        {
        }
        
        public WordDatumBase(String Name1, System.ValueType Address1, Get_Limit_Delegate min, Get_Limit_Delegate max, Boolean Read_Only1)
            : base(Name1, Address1, min, max, Read_Only1)
        {
        }
        #endregion --Constructor

        #region Conversions
        public override void FromPacket(ref SV_Data_Message Message, Byte message_offset)
        {
            Next_Value = Message.FromPacket<UInt16>(message_offset);
        }

        public override Boolean MatchesPacket(ref SV_Data_Message Message, Byte message_offset)
        {
            UInt16 val = Message.FromPacket<UInt16>(message_offset);

            return (( val == The_Next_Value) ? true : false);
        }

        public override void ToPacket(ref SV_Data_Message Message, Byte message_offset, Datum_Value_Enum which)
        {
            switch (which)
            {
                case (Datum_Value_Enum.Last_Value):
                    Message.ToPacket<UInt16>(The_Last_Value, message_offset);
                    break;
                case (Datum_Value_Enum.Next_Value):
                    Message.ToPacket<UInt16>(The_Next_Value, message_offset);
                    break;
            }
        }

        public override void FromBytes(Byte[] ByteArray, UInt16 Offset)
        {
            Next_Value = BitConverter.ToUInt16(ByteArray, Offset);
        }

        public override void ToBytes(Byte[] ByteArray, UInt16 Offset, Datum_Value_Enum which)
        {
            switch (which)
            {
                case (Datum_Value_Enum.Last_Value):
                    BitConverter.GetBytes(The_Last_Value).CopyTo(ByteArray, Offset);
                    break;
                case (Datum_Value_Enum.Next_Value):
                    BitConverter.GetBytes(The_Next_Value).CopyTo(ByteArray, Offset);
                    break;
            }
        }

        public override void generate_ErrorMessage_Generic()
        {
            StringBuilder str = new StringBuilder();

            str.AppendFormat("Range is {0} to {1}", Min_Value(), Max_Value());

            Error_Message_Generic = str.ToString();
        }

        public override Boolean FromString(String InputString)
        {
            UInt16 Converted_Value = 0;

            if (ConvertStringTo(InputString, ref Converted_Value, ref Last_Error_Message_Value))
            {
                Next_Value = Converted_Value;
                return true;
            }
            else
                return false;
        }

        public override Boolean ConvertStringTo(String InputString, ref UInt16 ConvertedInput, ref String Warning)
        {
            if (UInt16.TryParse(InputString, out ConvertedInput))
                return true;
            Warning = String.Format("\"{0}\" is not a number.  {1}", InputString, Error_Message_Generic);
            return false;
        }

        public override String ToString(Datum_Value_Enum which)
        {
            switch (which)
            {
                case (Datum_Value_Enum.Last_Value):
                    UInt16 Last_Val = The_Last_Value;
                    return Last_Val.ToString();
                case (Datum_Value_Enum.Next_Value):
                    UInt16 Next_Val = The_Next_Value;
                    return Next_Val.ToString();

                default:
                    throw (new System.ApplicationException("Invalid Enum value in ToString()"));
            }
        }
        
        public override String ToString(Datum_Value_Enum which, String format)
        {
            switch (which)
            {
                case (Datum_Value_Enum.Last_Value):
                    UInt16 Last_Val = The_Last_Value;
                    return Last_Val.ToString(format);
                case (Datum_Value_Enum.Next_Value):
                    UInt16 Next_Val = The_Next_Value;
                    return Next_Val.ToString(format);

                default:
                    throw (new System.ApplicationException("Invalid Enum value in ToString()"));
            }
        }

        #endregion --Conversions

        #region Ranges
        override public Boolean IsInRange(String InputString, ref String Error_Message)
        {
            UInt16 value = 0;

            if (ConvertStringTo(InputString, ref value, ref Error_Message))
                return IsInRange(value, ref Error_Message);
            else
                return false;
        }

        override public Boolean IsInRange(UInt16 val, ref String Error_Message)
        {
            StringBuilder str = new StringBuilder();

            if (val > Max_Value())
            {
                if (max_min_init_status == Max_Min_Init_Enum.Delegates)
                    generate_ErrorMessage_Generic();

                str.AppendFormat("{0} exceeds Max.  {1}", val, Error_Message_Generic);
                Error_Message = str.ToString();
                return false;
            }
            else
                if (val < Min_Value())
                {
                    if (max_min_init_status == Max_Min_Init_Enum.Delegates)
                        generate_ErrorMessage_Generic();

                    str.AppendFormat("{0} exceeds Min.  {1}", val, Error_Message_Generic);
                    Error_Message = str.ToString();
                    return false;
                }
                else
                {
                    Error_Message = "";
                    return true;
                }
        }

        override public Boolean IsInRange(UInt16 val)
        {
            if ((val > Max_Value()) || (val < Min_Value()))
                return false;
            else
                return true;
        }
        #endregion --Ranges

        #region IRRs
        public Object CreateUWordDatum()
        {
            UWord_Datum new_one;

            if (max_min_init_status == Max_Min_Init_Enum.Delegates)
                new_one = new UWord_Datum(this.Name, Address, Min_Value, Max_Value, Read_Only);
            else
                new_one = new UWord_Datum(this.Name, Address, default_min, default_max, Read_Only);
           
            new_one.Next_Value = this.Last_Value;
            new_one.Commit();
            new_one.Next_Value = this.Next_Value;

            return new_one;
        }
        #endregion --IRRs

        public override Boolean IsEqual(Datum_Convert_Interface Other)
        {
            return 
                (Address == Other.Address) &&
                (Last_Value == ((WordDatumBase)Other).Last_Value) && 
                (Next_Value == ((WordDatumBase)Other).Next_Value);
        }

        public override void Commit_postpone(ref Boolean changed)
        {
            UInt16 next_value = The_Next_Value;

            if ((The_Last_Value == next_value) && (LastValid == NextValid))
                changed = false;
            else
            {
                The_Last_Value = next_value;
                LastValid = NextValid;
                changed = true;
            }
        }

        public override void Revert_postpone(ref Boolean changed)
        {
            UInt16 last_value = The_Last_Value;

            if ((The_Next_Value == last_value) && (NextValid == LastValid))
                changed = false;
            else
            {
                The_Next_Value = last_value;
                NextValid = LastValid;
                changed = true;
            }
        }
    }
}
