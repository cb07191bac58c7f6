using System;
using System.Windows.Forms;
#if DEBUG
#else
#endif

namespace SellaLia
{
    public abstract partial class DatumBase_UInt16 : Datum_Convert_Interface
    {
        protected enum Max_Min_Init_Enum : byte { None, Values, Delegates }
        
        public delegate UInt16 Get_Limit_Delegate();

        #region Instance_Variables
        protected Boolean NextValid;
        protected Boolean LastValid;
        protected UInt16 The_Next_Value;
        protected UInt16 The_Last_Value;
        protected UInt16 The_Address;
        protected String The_Name;
        protected String Error_Message_Generic;
        protected String Last_Error_Message_Value;
        protected Boolean Read_Only_Value;        
        protected UInt16 default_max;
        protected UInt16 default_min;
        private Next_Changed_Delegate The_Next_Changed;
        private Operation_Delegate The_Operation;        
        public Get_Limit_Delegate Max_Value;
        public Get_Limit_Delegate Min_Value;
        protected Max_Min_Init_Enum max_min_init_status;
        #endregion --Instance_Variables

        public virtual event Next_Changed_Delegate Next_Changed
        {
            add { The_Next_Changed += value; }
            remove { The_Next_Changed -= value; }
        }

        protected virtual void raise_Next_Changed(Datum_Convert_Interface value0)
        {
            Next_Changed_Delegate evt = The_Next_Changed;
            if (evt!= null)
                evt(value0);
        }
 
        public virtual event Operation_Delegate Operation
        {
            add { The_Operation += value; }
            remove { The_Operation -= value; }
        }

        protected virtual void raise_Operation(Datum_Convert_Interface value0, Operation_Enum value1)
        {
            Operation_Delegate evt = The_Operation;
            if (evt != null)
                evt(value0, value1);
        }

        #region Accessors
        virtual public UInt16 Default_Maximum
        {
            get { return default_max; }
        }
        virtual public UInt16 Default_Minimum
        {
            get { return default_min; }
        }
        #endregion --Accessors

        #region Constructor
        public DatumBase_UInt16(String Name1, Boolean Read_Only1)
        {
            The_Name = Name1;

            Read_Only_Value = Read_Only1;

            max_min_init_status = Max_Min_Init_Enum.None;

            Initialize(Globals.Next_Address);
        }

        public DatumBase_UInt16(String Name1, System.ValueType Address1, Boolean Read_Only1)
        {
            The_Name = Name1;

            Read_Only_Value = Read_Only1;

            max_min_init_status = Max_Min_Init_Enum.None;

            Initialize(Address1);
        }

        public DatumBase_UInt16(String Name1, UInt16 min, UInt16 max, Boolean Read_Only1)
        {
            The_Name = Name1;

            Read_Only_Value = Read_Only1;

            default_max = max;

            default_min = min;

            max_min_init_status = Max_Min_Init_Enum.Values;

            Initialize(Globals.Next_Address);
        }

        public DatumBase_UInt16(String Name1, System.ValueType Address1, UInt16 min, UInt16 max, Boolean Read_Only1)
        {
            The_Name = Name1;

            Read_Only_Value = Read_Only1;

            default_max = max;

            default_min = min;

            max_min_init_status = Max_Min_Init_Enum.Values;

            Initialize(Address1);
        }

        public DatumBase_UInt16(String Name1, Get_Limit_Delegate min, Get_Limit_Delegate max, Boolean Read_Only1)
        {
            The_Name = Name1;

            Read_Only_Value = Read_Only1;

            Max_Value = max;

            Min_Value = min;

            max_min_init_status = Max_Min_Init_Enum.Delegates;

            Initialize(Globals.Next_Address);
        }

        public DatumBase_UInt16(String Name1, System.ValueType Address1, Get_Limit_Delegate min, Get_Limit_Delegate max, Boolean Read_Only1)
        {
            The_Name = Name1;

            Read_Only_Value = Read_Only1;

            Max_Value = max;

            Min_Value = min;

            max_min_init_status = Max_Min_Init_Enum.Delegates;

            Initialize(Address1);
        }

        protected void Initialize(System.ValueType Address1)
        {
            NextValid = false;
            LastValid = false;

            if (Address1 == null)
                The_Address = 0;
            else
            {
                The_Address = (UInt16)Address1;
                Int32 my_data_size = Data_Size;
                Globals.Next_Address = (UInt16)((UInt16)Address1 + my_data_size);
            }

            Last_Error_Message_Value = "";

            Max_Min_Initialize();

            // Finally, generate error message.
            if (!max_min_in_range_of())
                throw (new ApplicationException());
            generate_ErrorMessage_Generic();
        }
        #endregion --Constructor
 
#region Min_Max
        virtual public Boolean IsNextValid
        {
            get { return NextValid; }
        }

        virtual public Boolean IsLastValid
        {
            get { return LastValid; }
        }

        virtual protected void Max_Min_Initialize()
        {
            switch (max_min_init_status)
            {
                case (Max_Min_Init_Enum.None):
                        set_defaults_max_min();
                        Max_Value = get_max;
                        Min_Value = get_min;
                        break;
                case (Max_Min_Init_Enum.Values):
                        Max_Value = get_max;
                        Min_Value = get_min;
                        break;
                case (Max_Min_Init_Enum.Delegates):
                        set_defaults_max_min();
                        break;
            }
        }

        public abstract void set_defaults_max_min();

        virtual public void Set_Min_Max(Get_Limit_Delegate Min_Val, Get_Limit_Delegate Max_Val)
        {
            max_min_init_status = Max_Min_Init_Enum.None;

            if ( (Max_Val != null) || (Min_Val != null))
            {
                if (Max_Val != null)
                    Max_Value = Max_Val;
                if (Min_Val != null)
                    Min_Value = Min_Val;

                max_min_init_status = Max_Min_Init_Enum.Delegates;

                if (!max_min_in_range_of())
                    throw (new ApplicationException());
                generate_ErrorMessage_Generic();
            }
        }
#endregion --Min_Max

        protected UInt16 get_max()
        {
            return default_max;
        }

        protected UInt16 get_min()
        {
            return default_min;
        }

        public abstract void generate_ErrorMessage_Generic();

        virtual public Boolean DidChange { get { return (The_Next_Value == The_Last_Value) ? false : true; } }

        virtual public Boolean Read_Only
        {
            get { return Read_Only_Value; }
            set { Read_Only_Value = value; }
        }

        #region Datum_Convert_Interface_Members

        virtual public Byte Data_Size
        {
            get { return (2); }
        }

        virtual public UInt16 Address
        {
            get { return The_Address; }
        }

        virtual public String Name
        {
            get { return The_Name; }
        }

        virtual public String Last_Error_Message
        {
            get { return Last_Error_Message_Value; }
        }

        public abstract void Commit_postpone(ref Boolean changed);

        public virtual void Commit_finalize(Boolean changed)
        {
            if (changed)
                raise_Operation(this, Operation_Enum.Committed);
        }

        public abstract void Revert_postpone(ref Boolean changed);

        public virtual void Revert_finalize(Boolean changed)
        {
            if (changed)
                raise_Operation(this, Operation_Enum.Reverted);
        }

        public unsafe void Commit_postpone(Boolean* changed)
        {
            Commit_postpone(ref *changed);
        }

        public unsafe void Revert_postpone(Boolean* changed)
        {
            Revert_postpone(ref *changed);
        }

        public virtual void Commit()
        {
            Boolean changed = false;
            Commit_postpone(ref changed);
            Commit_finalize(changed);
        }

        public virtual void Revert()
        {
            Boolean changed = false;
            Revert_postpone(ref changed);
            Revert_finalize(changed);
        }

        public abstract Object Clone();

        public virtual Boolean IsEqual(Datum_Convert_Interface Other)
        {
            return false;
        }
        
        public virtual Boolean IsEqualTo(Datum_Convert_Interface Other)
        {
            if (this.GetType() != Other.GetType())
                return false;
            return IsEqual(Other);
        }
        
        #endregion --Datum_Convert_Interface_Members

        #region Conversions
        public abstract void FromPacket(ref SV_Data_Message Message, Byte message_offset);
        public abstract Boolean MatchesPacket(ref SV_Data_Message Message, Byte message_offset);

        public virtual void ToPacket(ref SV_Data_Message Message, Byte message_offset)
        {
            ToPacket(ref Message, message_offset, Datum_Value_Enum.Last_Value);
        }

        public abstract void ToPacket(ref SV_Data_Message Message, Byte message_offset, Datum_Value_Enum which);

        public override String ToString()
        {
            return ToString(Datum_Value_Enum.Last_Value);
        }

        public abstract String ToString(Datum_Value_Enum which);
        
        public virtual String ToString(String format)
        {
            return ToString(Datum_Value_Enum.Last_Value, format);
        }
        
        public abstract String ToString(Datum_Value_Enum which, String format);

        public abstract Boolean ConvertStringTo(String InputString, ref UInt16 ConvertedInput, ref String Warning);

        public abstract Boolean FromString(String InputString);

        public virtual void FromBytes(Byte[] ByteArray)
        {
            FromBytes(ByteArray, 0);
        }

        public abstract void FromBytes(Byte[] ByteArray, UInt16 Offset);

        public virtual void ToBytes(Byte[] ByteArray, Datum_Value_Enum which)
        {
            ToBytes(ByteArray, 0, which);
        }

        public virtual void ToBytes(Byte[] ByteArray)
        {
            ToBytes(ByteArray, (UInt16)0);
        }

        public virtual void ToBytes(Byte[] ByteArray, UInt16 Offset)
        {
            ToBytes(ByteArray, Offset, Datum_Value_Enum.Last_Value);
        }

        public abstract void ToBytes(Byte[] ByteArray, UInt16 Offset, Datum_Value_Enum which);

        #endregion --Conversions

        #region Ranges
        abstract public Boolean IsInRange(String InputString, ref String Error_Message);

        abstract public Boolean IsInRange(UInt16 val, ref String Error_Message);

        abstract public Boolean IsInRange(UInt16 val);

        /// <summary>
        /// Checks to see if Maximum and Minimum are in range of Max and Min.  This is important because Max and
        /// Min are going to define the range of other values, so if the definition of the max or min is
        /// out of range, you can get into deep trouble.
        /// </summary>
        abstract protected Boolean max_min_in_range_of();
#endregion --Ranges
    }
}
