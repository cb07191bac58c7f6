using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace SellaLia
{
    /// <summary>
    /// This is the abstract class for different Dataum types and is used to enable clients to get/set values without concious knowledge of its type.
    /// This means the coding is type independant but the data has type integrity.
    /// </summary>
    public abstract partial class SignedDatumBase : Datum_Convert_Interface
    {
        public delegate int Get_Limit_Delegate();
        protected enum Max_Min_Init_Enum : byte { None, Values, Delegates };

        #region Data Members

        protected bool NextValid;
        protected bool LastValid;
        /// <summary>
        /// The Last and Next (value)  are the central part of this.
        /// </summary>
        protected int The_Next_Value;
        protected int The_Last_Value;


        /// <summary>
        /// Address of where this datum is stored in the drA
        /// </summary>
        protected ushort The_Address;
        /// <summary>
        /// Name of datum
        /// </summary>
        protected string The_Name;
        /// <summary>
        /// The generic error message not incorporating any value specific error
        /// </summary>
        protected string Error_Message_Generic;

        protected string Last_Error_Message_Value;

        protected bool Read_Only_Value;

        private Next_Changed_Delegate Next_ChangedEvent;
        private Operation_Delegate OperationEvent;

        /// <summary>
        /// What the constructor inits these to, but these will change values can have no limit.
        /// </summary>
        public Get_Limit_Delegate Max_Value;
        public Get_Limit_Delegate Min_Value;

        protected Max_Min_Init_Enum max_min_init_status;

        #endregion


        protected int get_max() {
            return this.default_max;
        }

        protected int get_min() {
            return this.default_min;
        }

        #region Pickling

        /// <summary>
        /// OVERRIDE and expose with derived type
        ///  Reads the value from Message at message_offset and assigns it to Next_Value.
        /// </summary>
        public abstract void FromPacket(ref SV_Data_Message Message, byte message_offset);
        /// <summary>
        /// OVERRIDE and expose with derived type
        /// Checks whether the value in Message at message_offset equals Next_Value.
        /// </summary>
        /// <param name="Message"></param>
        /// <param name="message_offset"></param>
        /// <returns></returns>
        [return: MarshalAs(UnmanagedType.U1)]
        public abstract bool MatchesPacket(ref SV_Data_Message Message, byte message_offset);

        /// <summary>
        /// OVERRIDE and expose with derived type
        ///  Writes the requested value to Message at message_offset.
        /// </summary>
        public abstract void ToPacket(ref SV_Data_Message Message, byte message_offset, Datum_Value_Enum which);

        /// <summary>
        /// Writes the Last value to Message at message_offset.
        /// </summary>
        public virtual void ToPacket(ref SV_Data_Message Message, byte message_offset)
        {
            ToPacket(ref Message, message_offset, Datum_Value_Enum.Last_Value);
        }

        #endregion
        #region Error Checking Conversions
        public abstract void generate_ErrorMessage_Generic();
        #endregion

        #region String conversions
        /// <summary>
        /// OVERRIDE and expose with derived type
        /// Convert the requested value to string using default ToString conversions
        /// </summary>
        /// <returns></returns>
        public abstract string ToString(Datum_Value_Enum which);

        /// <summary>
        /// // OVERRIDE and expose with derived type
        /// </summary>
        /// <returns></returns>
        public override string ToString() { return this.ToString(Datum_Value_Enum.Last_Value); }


        /// <summary>
        ///   OVERRIDE and expose with derived type
        /// Convert the requested value to string with the format specified - e.g. the currency format. 
        /// </summary>
        /// <param name="format"></param>
        /// <returns></returns>
        public abstract string ToString(Datum_Value_Enum which, string format);

        /// <summary>
        /// // OVERRIDE and expose with derived type
        /// Convert the Last value to string with the format specified
        /// </summary>
        /// <returns></returns>
        public virtual string ToString(string format) { return this.ToString(Datum_Value_Enum.Last_Value, format); }

        /// <summary>
        /// Parse a decimal string number into a signed value given the limits of this datum 
        /// OVERRIDE and exppse with derived type.
        /// </summary>
        /// <param name="InputString"></param>
        /// <returns></returns>
        [return: MarshalAs(UnmanagedType.U1)]
        public abstract bool ConvertStringTo(string InputString, ref int ConvertedInput, ref string Warning);


        /// <summary>
        /// Parse a signed string into a value. since we're implementing a 
        /// specific data representation with  limits the whole things gets complicated
        /// and messy
        /// // OVERRIDE and expose with derived type
        /// </summary>
        /// <param name="InputString"></param>
        /// <returns></returns>
        [return: MarshalAs(UnmanagedType.U1)]
        public abstract bool FromString(string InputString);

        #region Byte Array Conversions
        /// <summary>
        /// OVERRIDE and expose with derived type
        /// Create the datum value from a Byte Array using the bytearray[Offset] ONWARDS for
        /// <Data_Size>
        /// </summary>
        /// <param name="ByteArray"></param>
        /// <param name="Offset"></param>
        public abstract void FromBytes(byte[] ByteArray, ushort Offset);

        /// <summary>
        /// Create a Byte Array from the datum value using the bytearray[Offset] ONWARDS for
        /// <Data_Size>
        /// OVERRIDE and expose with derived type
        /// </summary>
        /// <param name="ByteArray"></param>
        /// <param name="Offset"></param>
        public abstract void ToBytes(byte[] ByteArray, ushort Offset, Datum_Value_Enum which);

        public virtual void FromBytes(byte[] ByteArray)
        {
            FromBytes(ByteArray, (ushort)0);
        }

        public virtual void ToBytes(byte[] ByteArray, Datum_Value_Enum which)
        {
            ToBytes(ByteArray, (ushort)0, which);
        }

        public virtual void ToBytes(byte[] ByteArray)
        {
            ToBytes(ByteArray, (ushort)0);
        }

        public virtual void ToBytes(byte[] ByteArray, ushort Offset)
        {
            ToBytes(ByteArray, Offset, Datum_Value_Enum.Last_Value);
        }
        #endregion
        #endregion

        #region Range checking

        #region Checks Element against limits but sets nothing
        /// <summary>
        /// Tests whether the value given as a parameter is within this objects min and max values.
        /// </summary>
        /// <param name="InputString"></param>
        /// <param name="Error_Message"></param>
        /// <returns></returns>
        [return: MarshalAs(UnmanagedType.U1)]
        public abstract bool IsInRange(string InputString, ref string Error_Message);
        /// <summary>
        /// Tests whether the value given as a parameter is within this objects min and max values.
        /// </summary>
        /// <param name="val"></param>
        /// <param name="Error_Message"></param>
        /// <returns></returns>
        [return: MarshalAs(UnmanagedType.U1)]
        public abstract bool IsInRange(int val, ref string Error_Message);
        /// <summary>
        /// Tests whether the value given as a parameter is within this objects min and max values.
        /// </summary>
        /// <param name="val"></param>
        /// <returns></returns>
        [return: MarshalAs(UnmanagedType.U1)]
        public abstract bool IsInRange(int val);

        /// <summary>
        /// for validating during construction.  
        /// </summary>
        /// <returns></returns>
        [return: MarshalAs(UnmanagedType.U1)]
        protected abstract bool max_min_in_range_of();
        #endregion

        /// <summary>
        /// to ensure the proper derived class initialization, to be called within the  by the derived type.
        /// </summary>
        abstract public void set_defaults_max_min();


        protected int default_max, default_min; 
        #endregion

        #region Public Accessor Methods

        #region multi-cast events raisers

        public virtual  event Next_Changed_Delegate Next_Changed
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                Next_ChangedEvent = (Next_Changed_Delegate)Delegate.Combine(Next_ChangedEvent, value);

            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                Next_ChangedEvent = (Next_Changed_Delegate)Delegate.Remove(Next_ChangedEvent, value);
            }
        }
        protected virtual void raise_Next_Changed(Datum_Convert_Interface value0) {
            if (Next_ChangedEvent != null) { Next_ChangedEvent(value0); }
        }

        public virtual event Operation_Delegate Operation
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                OperationEvent = (Operation_Delegate)Delegate.Combine(OperationEvent, value);
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                OperationEvent = (Operation_Delegate)Delegate.Remove(OperationEvent, value);
            }
        }
        protected virtual void raise_Operation(Datum_Convert_Interface value0, Operation_Enum value1) {
            if (OperationEvent != null) { OperationEvent(value0, value1); }
        }
        #endregion

        public virtual int Default_Maximum { get { return default_max; } }

        public virtual int Default_Minimum { get { return default_min; } }

        public virtual bool IsNextValid {
            [return: MarshalAs(UnmanagedType.U1)]
            get { return this.NextValid; }
        }

        public virtual bool IsLastValid {
            [return: MarshalAs(UnmanagedType.U1)]
            get { return this.LastValid; }
        }

        /// <summary>
        /// Common for all
        /// </summary>
        public virtual byte Data_Size { get { return 4; } }

        public virtual ushort Address { get { return this.The_Address; } }

        public virtual string Name { get { return this.The_Name; } }

        /// <summary>
        /// Used to determine whether a change has actually occurred.
        /// </summary>
        public virtual bool DidChange {
            [return: MarshalAs(UnmanagedType.U1)]
            get { return this.The_Next_Value != this.The_Last_Value; }
        }

        virtual public bool Read_Only {
            [return: MarshalAs(UnmanagedType.U1)]
            get { return Read_Only_Value; }
            [param: MarshalAs(UnmanagedType.U1)]
            set { Read_Only_Value = value; }
        }

        virtual public string Last_Error_Message { get { return Last_Error_Message_Value; } }

        #endregion


        #region Changers

        /// <summary>
        /// Commit Next Value to Last and set flag if changed
        /// </summary>
        public abstract unsafe void Commit_postpone(bool* changed);

        /// <summary>
        /// Revert the change in next value to be the last one and set flag if changed
        /// </summary>
        public abstract unsafe void Revert_postpone(bool* changed);

        /// <summary>
        /// Deep-copy clone-ing
        /// </summary>
        public abstract object Clone();

        /// <summary>
        /// This is Called after commit_postpone and does the force-full-update if relevant
        /// </summary>
        /// <param name="changed"></param>
        public virtual void Commit_finalize([MarshalAs(UnmanagedType.U1)]bool changed)
        {
            if (changed) { raise_Operation(this, Operation_Enum.Committed); }
        }

        /// <summary>
        /// This is Called after revert_postpone and does the force-full-update if relevant
        /// </summary>
        /// <param name="changed"></param>
        public virtual void Revert_finalize([MarshalAs(UnmanagedType.U1)]bool changed)
        {
            if (changed) { raise_Operation(this, Operation_Enum.Reverted); }
        }

        /// <summary>
        /// Commit Next Value to Last and tell the listeners if changed
        /// </summary>
        public virtual unsafe void Commit()
        {
            bool changed = false;
            this.Commit_postpone(&changed);
            this.Commit_finalize(changed);
        }

        /// <summary>
        /// Revert Next Value to Last and tell the listeners if changed
        /// </summary>
        public virtual unsafe void Revert()
        {
            bool changed = false;
            this.Revert_postpone(&changed);
            this.Revert_finalize(changed);
        }

        #region Comparators For converting pickled etc to one being deserialized to the other

        /// <summary>
        /// For getting to here YOU ARE ALREADY ASSURED OF THE SAME TYPE
        /// </summary>
        /// <param name="Other"></param>
        /// <returns></returns>
        [return: MarshalAs(UnmanagedType.U1)]
        public virtual bool IsEqual(Datum_Convert_Interface Other)
        {
            return false;
        }

        /// <summary>
        /// Test if 2 Datums are bitwise equal
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public virtual bool IsEqualTo(Datum_Convert_Interface Other)
        {
            if (this.GetType() != Other.GetType()) { return false; }
            return this.IsEqual(Other);
        }


        #endregion
        #endregion


        public virtual void Set_Min_Max(SignedDatumBase.Get_Limit_Delegate Min_Val,
            SignedDatumBase.Get_Limit_Delegate Max_Val) {
                this.max_min_init_status = Max_Min_Init_Enum.None; 
                if( (Max_Val != null) || (Min_Val != null)) { 
                    if( Max_Val != null ) { Max_Value = Max_Val; }
                    if (Min_Val != null) { Min_Value = Min_Val; }
                    this.max_min_init_status = Max_Min_Init_Enum.Delegates;
                    if(!this.max_min_in_range_of())
                        throw new System.ApplicationException();
                    this.generate_ErrorMessage_Generic();
                }
        }
        #region Constructors

        /// <summary>
        /// Constructor to simplify ports and allow 0 structure elements to assigned to []
        /// </summary>
        public SignedDatumBase(string Name1,
            [MarshalAs(UnmanagedType.U1)]bool Read_Only1)
        {
            this.The_Name = Name1;
            this.Read_Only_Value = Read_Only1;
            this.max_min_init_status = Max_Min_Init_Enum.None; 
            this.Initialize(Globals.Next_Address);

        }

       /// <summary>
       /// For dynamic storage allocation
       /// </summary>
        /// <param name="Name1"></param>
        /// <param name="Address1"></param>
        /// <param name="Read_Only1"></param>
        public SignedDatumBase(string Name1,
            System.ValueType Address1,
            [MarshalAs(UnmanagedType.U1)]bool Read_Only1)
        {
            this.The_Name = Name1;
            this.Read_Only_Value = Read_Only1;
            this.max_min_init_status = Max_Min_Init_Enum.None; 
            this.Initialize(Address1);
        }



        /// <summary>
        /// Constructor to simplify ports and allow 0 structure elements to init to []
        /// </summary>
        public SignedDatumBase(string Name1,
            int  min,
            int  max,
            [MarshalAs(UnmanagedType.U1)]bool Read_Only1)
        {
            this.The_Name = Name1;
            this.Read_Only_Value = Read_Only1;
            this.default_max = max;
            this.default_min = min;
            this.max_min_init_status = Max_Min_Init_Enum.Values; 

            this.Initialize(Globals.Next_Address);

        }

     /// <summary>
     /// Constructor for dynamic datum allocation
     /// </summary>
     /// <param name="Name1"></param>
     /// <param name="Address1"></param>
     /// <param name="min"></param>
     /// <param name="max"></param>
     /// <param name="Read_Only1"></param>
        public SignedDatumBase(string Name1,
            System.ValueType Address1,
            int min,
            int max,
            [MarshalAs(UnmanagedType.U1)]bool Read_Only1)
        {
            this.The_Name = Name1;
            this.Read_Only_Value = Read_Only1;
            this.default_max = max;
            this.default_min = min;
            this.max_min_init_status = Max_Min_Init_Enum.Values; 
            this.Initialize(Address1);

        }

        /// <summary>
        /// This is for specifyling the Max and min values as functions
        /// </summary>
        /// <param name="Name1"></param>
        /// <param name="min"></param>
        /// <param name="max"></param>
        /// <param name="Read_Only1"></param>
        public SignedDatumBase(string Name1, 
            Get_Limit_Delegate min,
            Get_Limit_Delegate max,
            [MarshalAs(UnmanagedType.U1)]bool Read_Only1)
        {
            this.The_Name = Name1;
            this.Read_Only_Value = Read_Only1;
            this.Max_Value = max;
            this.Min_Value = min;
            this.max_min_init_status = Max_Min_Init_Enum.Delegates; 
            this.Initialize(Globals.Next_Address);
        }

        /// <summary>
        /// This is for specifyling the Max and min values as functions
        /// </summary>
        /// <param name="Name1"></param>
        /// <param name="Address1"></param>
        /// <param name="min"></param>
        /// <param name="max"></param>
        /// <param name="Read_Only1"></param>
        public SignedDatumBase(string Name1,
            System.ValueType Address1,
            Get_Limit_Delegate min,
            Get_Limit_Delegate max,
            [MarshalAs(UnmanagedType.U1)]bool Read_Only1)
        {
            this.The_Name = Name1;
            this.Read_Only_Value = Read_Only1;
            this.Max_Value = max;
            this.Min_Value = min;
            this.max_min_init_status = Max_Min_Init_Enum.Delegates; 
            this.Initialize(Address1);
        }

        protected void Initialize(System.ValueType Address1) {
            this.NextValid = false; 
            this.LastValid = false;


            if (Address1 == null) {
                this.The_Address = 0;
            }
            else {
                this.The_Address = (ushort)Address1 ;
                int sz = this.Data_Size; 
                Globals.Next_Address = (ushort)((ushort)Address1 + sz);
            }
            this.Last_Error_Message_Value = ""; 
            this.Max_Min_Initialize();
            if(!max_min_in_range_of())
                throw new System.ApplicationException();
            this.generate_ErrorMessage_Generic();

        }
        protected virtual void Max_Min_Initialize() {
            switch(this.max_min_init_status) {
                case (Max_Min_Init_Enum.None): 
                    this.set_defaults_max_min(); 
                    this.Max_Value = this.get_max;
                    this.Min_Value = this.get_min;
                    break;
                case(Max_Min_Init_Enum.Values):
                    this.Max_Value = this.get_max;
                    this.Min_Value = this.get_min;
                    break;
                case (Max_Min_Init_Enum.Delegates):
                    this.set_defaults_max_min(); 
                    break;

            }
        }
        #endregion

    }
}
