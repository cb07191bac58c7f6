/*
 * Defines the datum event delegates and a hierarchy of one-byte data, each holding a pending Next
 * and a committed Last value, an address and range limits. The constructor records how limits were
 * supplied (none, fixed bytes or delegates). Initialize then reserves the address, installs limit
 * delegates, checks them and builds the generic range message. Packets, byte arrays and strings
 * all feed Next through the Next_Value setter, which checks the range and raises Next_Changed.
 * Commit and Revert run a postpone step, which moves the value and reports a change, then a
 * finalize step, which raises Operation.
 */
using System;
using System.Text;
using System.Windows.Forms;


namespace SellaLia
{
    #region delegates
    public delegate void Next_Changed_Delegate(Datum_Convert_Interface value0);
    /// <summary>
    /// Second argument tells listeners whether the datum was committed, reverted or changed.
    /// </summary>
    public delegate void Operation_Delegate(Datum_Convert_Interface value0, Operation_Enum value1);

    #endregion delegates

    #region Enums

    //for Datum event handler delegates
    public enum Operation_Enum : byte { Committed, Reverted, Changed, None, Receive = Committed }

    #endregion Enums

    public abstract partial class DatumBase_Byte : Datum_Convert_Interface
    {
        #region delegates

        /// <summary>
        /// Called every time a range check or the range message runs, so limits supplied this way
        /// can change after construction.
        /// </summary>
        public delegate byte Get_Limit_Delegate();

        #endregion delegates

        #region Events

        /// <summary>
        /// Records how limits were supplied: None means none were given, Values means fixed bytes,
        /// Delegates means caller callbacks.
        /// </summary>
        protected enum Max_Min_Init_Enum : byte { None, Values, Delegates, }

        public virtual event Next_Changed_Delegate Next_Changed;
        /// <summary>
        /// Copying the event into a local keeps the null test and the call on the same handler
        /// list.
        /// </summary>
        protected virtual void raise_Next_Changed(Datum_Convert_Interface value0)
        { Next_Changed_Delegate handler = Next_Changed; if (handler != null) { handler(value0); } }
        public virtual event Operation_Delegate Operation;
        protected virtual void raise_Operation(Datum_Convert_Interface value0, Operation_Enum value1)
        { Operation_Delegate handler = Operation; if (handler != null) { handler(value0, value1); } }

        #endregion Events

        #region classvariables
        //Protected Variables
        protected bool NextValid = false;
        protected bool LastValid = false;
        protected Byte The_Next_Value;
        protected Byte The_Last_Value;
        protected UInt16 The_Address;
        protected String The_Name;
        /// <summary>
        /// "Range is min to max" text appended to every range or parse failure message.
        /// </summary>
        protected String Error_Message_Generic;
        protected String Last_Error_Message_Value;
        protected bool Read_Only_Value;
        /// <summary>
        /// Fixed limits used by get_max and get_min; they are also set in the other modes by
        /// set_defaults_max_min.
        /// </summary>
        protected byte default_max;
        protected byte default_min;

        #endregion classvariables

        #region properties

        //Public Properties

        public virtual byte Default_Maximum { get { return default_max; } }
        public virtual byte Default_Minimum { get { return default_min; } }
        public virtual bool IsNextValid { get { return NextValid; } }
        public virtual bool IsLastValid { get { return LastValid; } }

        public virtual byte Data_Size { get { return 1; } }
        public virtual UInt16 Address { get { return The_Address; } }
        public virtual string Name { get { return The_Name; } }
        /// <summary>
        /// Compares values only; a change of validity alone does not count here, though it does in
        /// Commit_postpone.
        /// </summary>
        public virtual bool DidChange
        {
            get
            {
                if (The_Next_Value != The_Last_Value) { return true; }
                else { return false; }
            }
        }
        public virtual bool Read_Only
        {
            get { return Read_Only_Value; }
            set { Read_Only_Value = value; }
        }
        public virtual string Last_Error_Message { get { return Last_Error_Message_Value; } }

        #endregion properties

        /// <summary>
        /// Chosen by the constructor overload and read by Max_Min_Initialize, IsInRange and the
        /// Clone helpers.
        /// </summary>
        protected Max_Min_Init_Enum max_min_init_status = Max_Min_Init_Enum.None;

        /// <summary>
        /// In the None and Values modes these point at get_max and get_min; in Delegates mode they
        /// hold the caller's callbacks.
        /// </summary>
        public Get_Limit_Delegate Max_Value;
        public Get_Limit_Delegate Min_Value;

        /// <summary>
        /// Reads default_max at call time, so later changes to the field show up in range checks.
        /// </summary>
        protected byte get_max()
        {
            return default_max;
        }
        protected byte get_min()
        {
            return default_min;
        }

        #region methods

        /// <summary>
        /// Raises Operation only when the postpone step reported a change.
        /// </summary>
        public virtual void Commit_finalize(bool changed) { if (changed) { raise_Operation(this, Operation_Enum.Committed); } }
        public virtual void Revert_finalize(bool changed) { if (changed) { raise_Operation(this, Operation_Enum.Reverted); } }
        public abstract unsafe void Commit_postpone(bool* changed);
        public abstract unsafe void Revert_postpone(bool* changed);
        /// <summary>
        /// Postpone moves the value and sets the flag; finalize then raises the event, so handlers
        /// see the updated value.
        /// </summary>
        public virtual unsafe void Commit() { bool changed = false; Commit_postpone(&changed); Commit_finalize(changed); }
        public virtual unsafe void Revert() { bool changed = false; Revert_postpone(&changed); Revert_finalize(changed); }

        public abstract object Clone();
        /// <summary>
        /// The base version reports false; IsEqualTo checks that the exact types match before
        /// calling the override.
        /// </summary>
        public virtual bool IsEqual(Datum_Convert_Interface Other) { return false; }
        public virtual bool IsEqualTo(Datum_Convert_Interface Other)
        {
            if (this.GetType() != Other.GetType()) { return false; }
            return IsEqual(Other);
        }

        public abstract void FromPacket(ref SV_Data_Message Message, byte message_offset);
        public abstract bool MatchesPacket(ref SV_Data_Message Message, byte message_offset);

        public virtual void ToPacket(ref SV_Data_Message Message, byte message_offset) { ToPacket(ref Message, message_offset, Datum_Value_Enum.Last_Value); }
        public abstract void ToPacket(ref SV_Data_Message Message, byte message_offset, Datum_Value_Enum which);

        public override string ToString() { return ToString(Datum_Value_Enum.Last_Value); }
        public virtual string ToString(string format) { return ToString(Datum_Value_Enum.Last_Value, format); }
        public abstract string ToString(Datum_Value_Enum which);
        public abstract string ToString(Datum_Value_Enum which, string format);

        public abstract bool ConvertStringTo(string InputString, ref byte ConvertedInput, ref string Warning);
        public abstract bool FromString(string InputString);

        public virtual void FromBytes(Byte[] ByteArray) { FromBytes(ByteArray, 0); }
        public abstract void FromBytes(Byte[] ByteArray, UInt16 Offset);
        public virtual void ToBytes(Byte[] ByteArray, Datum_Value_Enum which) { ToBytes(ByteArray, 0, which); }
        public virtual void ToBytes(Byte[] ByteArray) { ToBytes(ByteArray, (UInt16)0); }
        public virtual void ToBytes(Byte[] ByteArray, UInt16 Offset) { ToBytes(ByteArray, Offset, Datum_Value_Enum.Last_Value); }
        public abstract void ToBytes(Byte[] ByteArray, UInt16 Offset, Datum_Value_Enum which);

        public abstract bool IsInRange(string InputString, ref string Error_Message);
        public abstract bool IsInRange(byte val, ref string Error_Message);
        public abstract bool IsInRange(byte val);

        /// <summary>
        /// A null argument leaves that limit as it was. With both null, only the status is reset to
        /// None and nothing else changes. Otherwise the mode becomes Delegates, the limits are
        /// checked (which throws ApplicationException on failure) and the range message is rebuilt.
        /// </summary>
        public virtual void Set_Min_Max(Get_Limit_Delegate Min_Val, Get_Limit_Delegate Max_Val)
        {
            max_min_init_status = Max_Min_Init_Enum.None;
            if ((Max_Val != null) || (Min_Val != null))
            {
                if (Max_Val != null)
                {
                    Max_Value = Max_Val;
                }
                if (Min_Val != null)
                {
                    Min_Value = Min_Val;
                }
                max_min_init_status = Max_Min_Init_Enum.Delegates;
                if (!max_min_in_range_of())
                {
                    throw new ApplicationException();
                }
                generate_ErrorMessage_Generic();
            }
        }

        protected abstract bool max_min_in_range_of();
        /// <summary>
        /// None sets the defaults and points the delegates at them. Values keeps the constructor's
        /// bytes and points the delegates at them. Delegates keeps the caller's callbacks but still
        /// sets the defaults, so Default_Maximum and Default_Minimum hold values.
        /// </summary>
        protected virtual void Max_Min_Initialize()
        {
            switch (max_min_init_status)
            {
                case Max_Min_Init_Enum.None:
                    set_defaults_max_min();
                    Max_Value = new Get_Limit_Delegate(get_max);
                    Min_Value = new Get_Limit_Delegate(get_min);
                    break;
                case Max_Min_Init_Enum.Values:
                    Max_Value = new Get_Limit_Delegate(get_max);
                    Min_Value = new Get_Limit_Delegate(get_min);
                    break;
                case Max_Min_Init_Enum.Delegates:
                    set_defaults_max_min();
                    break;
                default:
                    break;
            }
        }
        public abstract void set_defaults_max_min();

        public abstract void generate_ErrorMessage_Generic();

    #endregion methods


    #region Contructors

    /// <summary>
    /// Initialize runs from this base constructor, so the overrides it calls (Data_Size,
    /// set_defaults_max_min, generate_ErrorMessage_Generic) run before any derived constructor
    /// body.
    /// </summary>
    public DatumBase_Byte(string Name1, bool Read_Only1)
        {
            The_Name = Name1;
            Read_Only_Value = Read_Only1;
            max_min_init_status = Max_Min_Init_Enum.None;
            // Takes the next free global address, which is boxed to System.ValueType for
            // Initialize.
            Initialize(Globals.Next_Address);
        }
        public DatumBase_Byte(string Name1, System.ValueType Address1, bool Read_Only1)
        {
            The_Name = Name1;
            Read_Only_Value = Read_Only1;
            max_min_init_status = Max_Min_Init_Enum.None;
            Initialize(Address1);
        }
        public DatumBase_Byte(string Name1, Byte min, Byte max, bool Read_Only1)
        {
            The_Name = Name1;
            Read_Only_Value = Read_Only1;
            default_max = max;
            default_min = min;
            max_min_init_status = Max_Min_Init_Enum.Values;
            Initialize(Globals.Next_Address);
        }
        public DatumBase_Byte(string Name1, System.ValueType Address1, Byte min, Byte max, bool Read_Only1)
        {
            The_Name = Name1;
            Read_Only_Value = Read_Only1;
            default_max = max;
            default_min = min;
            max_min_init_status = Max_Min_Init_Enum.Values;
            Initialize(Address1);
        }

        public DatumBase_Byte(string Name1, Get_Limit_Delegate min, Get_Limit_Delegate max, bool Read_Only1)
        {
            The_Name = Name1;
            Read_Only_Value = Read_Only1;
            Max_Value = max;
            Min_Value = min;
            max_min_init_status = Max_Min_Init_Enum.Delegates;
            Initialize(Globals.Next_Address);
        }
        public DatumBase_Byte(string Name1, System.ValueType Address1, Get_Limit_Delegate min, Get_Limit_Delegate max, bool Read_Only1)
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

            // A null address gives address 0 and leaves Globals.Next_Address untouched.
            if (Address1 == null) { The_Address = 0; }
            else
            {
                // Unboxing needs the boxed value to be exactly a UInt16; a boxed int throws
                // InvalidCastException. With address 0x20, the global moves to 0x21, because
                // Data_Size is 1.
                The_Address = (UInt16)Address1;
                int size = Data_Size;
                Globals.Next_Address = (UInt16)((UInt16)Address1 + size);
            }

            Last_Error_Message_Value = "";
            // Limits must be installed first, because the range message below calls Min_Value()
            // and Max_Value(), which needs both delegates set.
            Max_Min_Initialize();
            if (!max_min_in_range_of())
            {
                throw new ApplicationException();
            }
            generate_ErrorMessage_Generic();
        }
        #endregion Contructors

    }

    public abstract partial class ByteDatumBase : DatumBase_Byte
    {
        #region properties 

        /// <summary>
        /// The value is stored even when out of range, but it is then marked invalid and the reason
        /// goes to Last_Error_Message. With limits 0 to 100, setting 150 stores 150 with NextValid
        /// false and the message "150 exceeds Max.  Range is 0 to 100".
        /// </summary>
        public virtual byte Next_Value
        {
            get { return The_Next_Value; }
            set
            {
                // Validity is recomputed on every set, so a Next_Changed can come from a change in
                // validity alone.
                bool Valid = IsInRange(value, ref Last_Error_Message_Value);
                if ((The_Next_Value != value) || (this.NextValid != Valid))
                {
                    The_Next_Value = value;
                    this.NextValid = Valid;
                    raise_Next_Changed(this);
                }
            }
        }

        /// <summary>
        /// Sets Last directly, without Commit and without an Operation event; it raises
        /// Next_Changed whenever the new Last differs from Next.
        /// </summary>
        public virtual byte Last_Value
        {
            get { return The_Last_Value; }
            set
            {
                this.LastValid = this.IsInRange(value);
                The_Last_Value = value;
                if (The_Next_Value != value) raise_Next_Changed(this);
            }
        }
        #endregion properties

        #region methods

        /// <summary>
        /// Any pair of byte limits is accepted, so the checks in Initialize and Set_Min_Max pass
        /// here.
        /// </summary>
        protected override bool max_min_in_range_of() { return true; }

        /// <summary>
        /// The full byte range, 0 to 255, is used when no limits are supplied.
        /// </summary>
        public override void set_defaults_max_min()
        {
            default_min = 0;
            default_max = 255;
        }

        public override void FromPacket(ref SV_Data_Message Message, byte message_offset)
        {
            // Goes through the Next_Value setter, so packet input is range-checked and raises
            // Next_Changed.
            Next_Value = Message.FromPacket<byte>(message_offset);
        }

        public override bool MatchesPacket(ref SV_Data_Message Message, byte message_offset)
        {
            byte input = Message.FromPacket<byte>(message_offset);
            // Compares against the pending Next value.
            return input == this.The_Next_Value;
        }

        public override void ToPacket(ref SV_Data_Message Message, byte message_offset, Datum_Value_Enum which)
        {
            switch (which)
            {
                case Datum_Value_Enum.Last_Value:
                    Message.ToPacket<byte>(this.The_Last_Value, message_offset); break;
                case Datum_Value_Enum.Next_Value:
                    Message.ToPacket<byte>(this.The_Next_Value, message_offset); break;
                // Any other selector writes nothing.
                default: break;
            }
        }

        public override void FromBytes(Byte[] ByteArray, UInt16 Offset)
        {
            // Goes through the Next_Value setter, like FromPacket.
            Next_Value = ByteArray[Offset];
        }

        public override void ToBytes(Byte[] ByteArray, UInt16 Offset, Datum_Value_Enum which)
        {
            switch (which)
            {
                case Datum_Value_Enum.Last_Value: ByteArray[Offset] = this.The_Last_Value; break;
                case Datum_Value_Enum.Next_Value: ByteArray[Offset] = this.The_Next_Value; break;
                default: break;
            }
        }

        public override void generate_ErrorMessage_Generic()
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            // Calls the delegates, so the text reflects the limits as they are at this moment.
            sb.AppendFormat("Range is {0} to {1}", Min_Value(), Max_Value());
            Error_Message_Generic = sb.ToString();
        }

        public override bool FromString(string InputString)
        {
            byte ConvertedInput = 0;
            // Returns true once the text parses, even if the value then falls outside the limits;
            // IsNextValid tells whether it did.
            if (ConvertStringTo(InputString, ref ConvertedInput, ref Last_Error_Message_Value) == true) { this.Next_Value = ConvertedInput; return true; }
            else { return false; }
        }

        public override bool ConvertStringTo(string InputString, ref byte ConvertedInput, ref string Warning)
        {
            // byte.TryParse rejects anything outside 0 to 255, so "256" and "-1" fail with the
            // not-a-number message.
            if (byte.TryParse(InputString, out ConvertedInput)) { return true; }
            Warning = string.Format("\"{0}\" is not a number.  {1}", InputString, Error_Message_Generic);
            return false;
        }

        public override string ToString(Datum_Value_Enum which)
        {
            switch (which)
            {
                case Datum_Value_Enum.Last_Value: byte loc = The_Last_Value; return loc.ToString();
                case Datum_Value_Enum.Next_Value: byte loc1 = The_Next_Value; return loc1.ToString();
            }
            // Reached only for a selector other than Last_Value or Next_Value.
            throw new ApplicationException("Invalid Enum value in ToString()");
        }

        public override string ToString(Datum_Value_Enum which, string format)
        {
            switch (which)
            {
                case Datum_Value_Enum.Last_Value: byte loc = The_Last_Value; return loc.ToString(format);
                case Datum_Value_Enum.Next_Value: byte loc1 = The_Next_Value; return loc1.ToString(format);
            }
            throw new ApplicationException("Invalid Enum value in ToString()");
        }

        public override bool IsInRange(string InputString, ref string Error_Message)
        {
            byte ConvertedInput = 0;
            if (ConvertStringTo(InputString, ref ConvertedInput, ref Error_Message) == true) { return IsInRange(ConvertedInput, ref Error_Message); }
            else { return false; }
        }

        public override bool IsInRange(byte val, ref string Error_Message)
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            if (val > Max_Value())
            {
                // In Delegates mode the limits may have moved, so the generic message is rebuilt
                // before use. The maximum is checked before the minimum.
                if (max_min_init_status == Max_Min_Init_Enum.Delegates) { generate_ErrorMessage_Generic(); }
                sb.AppendFormat("{0} exceeds Max.  {1}", val, Error_Message_Generic);
                Error_Message = sb.ToString();
                return false;
            }
            else if (val < Min_Value())
            {
                if (max_min_init_status == Max_Min_Init_Enum.Delegates) { generate_ErrorMessage_Generic(); }
                sb.AppendFormat("{0} exceeds Min.  {1}", val, Error_Message_Generic);
                Error_Message = sb.ToString();
                return false;
            }
            else
            {
                Error_Message = "";
                return true;
            }

        }

        public override bool IsInRange(byte val)
        {
            // Both bounds are inclusive: with limits 10 to 20, both 10 and 20 pass.
            if (val <= Max_Value() && val >= Min_Value()) return true;
            else return false;
        }

        public override bool IsEqual(Datum_Convert_Interface Other)
        {
            // Casts Other to ByteDatumBase, so it relies on IsEqualTo having matched the types; it
            // compares address, Last and Next.
            if ((Address == Other.Address) && (Last_Value == ((ByteDatumBase)Other).Last_Value) && (Next_Value == ((ByteDatumBase)Other).Next_Value)) { return true; }
            else { return false; }
        }

        /// <summary>
        /// Copies only when the value or validity differs, and reports a change in exactly that
        /// case.
        /// </summary>
        public override unsafe void Commit_postpone(bool* changed)
        {
            byte Value = The_Next_Value;
            if ((The_Last_Value == Value) && (this.LastValid == this.NextValid)) { *changed = false; }
            else
            {
                The_Last_Value = Value;
                this.LastValid = this.NextValid;
                *changed = true;
            }
        }
        /// <summary>
        /// Mirror of Commit_postpone, moving Last and LastValid back into Next.
        /// </summary>
        public override unsafe void Revert_postpone(bool* changed)
        {
            byte Value = The_Last_Value;
            if ((The_Next_Value == Value) && (this.NextValid == this.LastValid)) { *changed = false; }
            else
            {
                The_Next_Value = Value;
                this.NextValid = LastValid;
                *changed = true;
            }
        }
        /// <summary>
        /// Builds a fresh UByte_Datum at the same address, sharing the same delegate instances in
        /// Delegates mode. Passing an explicit address also sets Globals.Next_Address to Address +
        /// 1. Setting Next to Last and committing, then setting Next again, reproduces both values,
        /// with validity recomputed against the clone's limits. Subscribers are not carried over.
        /// </summary>
        public object CloneAsUByteDatum()
        {
            UByte_Datum NewVariable;
            if (max_min_init_status == Max_Min_Init_Enum.Delegates)
            { NewVariable = new UByte_Datum(this.Name, (System.ValueType)(this.Address), Min_Value, Max_Value, this.Read_Only); }
            else
            {
                byte min = default_min;
                byte max = default_max;
                NewVariable = new UByte_Datum(this.Name, (System.ValueType)(this.Address), min, max, this.Read_Only);
            }
            NewVariable.Next_Value = Last_Value;
            NewVariable.Commit();
            NewVariable.Next_Value = Next_Value;
            return NewVariable;
        }
        /// <summary>
        /// Same sequence as CloneAsUByteDatum, but it builds a Percentage_Datum.
        /// </summary>
        public object CloneAsPercentageDatum()
        {
            Percentage_Datum NewVariable;
            if (max_min_init_status == Max_Min_Init_Enum.Delegates)
            { NewVariable = new Percentage_Datum(this.Name, (System.ValueType)(this.Address), Min_Value, Max_Value, this.Read_Only); }
            else
            {
                byte min = default_min;
                byte max = default_max;
                NewVariable = new Percentage_Datum(this.Name, (System.ValueType)(this.Address), min, max, this.Read_Only);
            }
            NewVariable.Next_Value = Last_Value;
            NewVariable.Commit();
            NewVariable.Next_Value = Next_Value;
            return NewVariable;
        }
        #endregion methods

        #region constructors
        public ByteDatumBase(string Name1, bool Read_Only1) : base(Name1, Read_Only1) { }
        public ByteDatumBase(string Name1, System.ValueType Address1, bool Read_Only1) : base(Name1, Address1, Read_Only1) { }
        public ByteDatumBase(string Name1, byte min, byte max, bool Read_Only1) : base(Name1, min, max, Read_Only1) { }
        public ByteDatumBase(string Name1, System.ValueType Address1, byte min, byte max, bool Read_Only1) : base(Name1, Address1, min, max, Read_Only1) { }

        public ByteDatumBase(string Name1, Get_Limit_Delegate min, Get_Limit_Delegate max, bool Read_Only1) : base(Name1, min, max, Read_Only1) { }
        public ByteDatumBase(string Name1, System.ValueType Address1, Get_Limit_Delegate min, Get_Limit_Delegate max, bool Read_Only1) : base(Name1, Address1, min, max, Read_Only1) { }
        #endregion Contructors

    }


    #region Datum Types
    public partial class UByte_Datum : ByteDatumBase
    {
        #region constructors
        /// <summary>
        /// Takes the next global address and, with no limits given, gets the full 0 to 255 range
        /// and is writable.
        /// </summary>
        public UByte_Datum(string Name1) : base(Name1, false) { }
        public UByte_Datum(string Name1, byte min, byte max) : base(Name1, min, max, false) { }
        public UByte_Datum(string Name1, System.ValueType Address1, byte min, byte max, bool Read_Only1) : base(Name1, Address1, min, max, Read_Only1) { }
        public UByte_Datum(string Name1, System.ValueType Address1, Get_Limit_Delegate min, Get_Limit_Delegate max, bool Read_Only1) : base(Name1, Address1, min, max, Read_Only1) { }
        #endregion constructors

        #region methods
        /// <summary>
        /// Every clone of this type comes from CloneAsUByteDatum.
        /// </summary>
        public override object Clone() { return CloneAsUByteDatum(); }
        #endregion methods
    }
    #endregion Datum Types

}
