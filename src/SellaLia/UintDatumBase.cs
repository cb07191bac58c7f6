/*
 * Holds the shared state of an unsigned 32-bit datum: a pending next value and a committed last
 * value, each with its own validity flag, plus an address, a name and min/max limits that are
 * always read through delegates. Each constructor records the name, the read-only flag and how the
 * limits were supplied, then calls Initialize. Initialize assigns the address, advances
 * Globals.Next_Address, binds the limits and builds the generic error text. Commit and Revert call
 * the derived postpone step, then raise Operation only if something changed. Overloads that omit
 * an offset use 0, and overloads that omit which value use Last_Value.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace SellaLia
{
    /// <summary>
    /// The unsigned 32-bit sibling of SignedDatumBase: the base of UDWordDatumBase.
    /// </summary>
    public abstract partial class UintDatumBase : Datum_Convert_Interface
    {
        /// <summary>
        /// Limits are read by calling a function, so they can be fixed numbers (via
        /// get_max/get_min) or caller functions that are evaluated on every range check.
        /// </summary>
        public delegate uint Get_Limit_Delegate();
        /// <summary>
        /// Records which constructor form was used. Max_Min_Initialize and derived code such as
        /// CopyDatum and IsInRange branch on it.
        /// </summary>
        protected enum Max_Min_Init_Enum : byte { None, Values, Delegates };

        #region Data Members

        /// <summary>
        /// Initialize sets both flags to false. Commit and Revert copy a flag together with its
        /// value.
        /// </summary>
        protected bool NextValid;
        protected bool LastValid;
        /// <summary>
        /// The_Next_Value is the pending edit and The_Last_Value is the committed value. DidChange
        /// compares the two.
        /// </summary>
        protected uint The_Next_Value;
        protected uint The_Last_Value;
        protected ushort The_Address;
        protected string The_Name;
        /// <summary>
        /// Error_Message_Generic is built at the end of Initialize. Last_Error_Message_Value starts
        /// as the empty string.
        /// </summary>
        protected string Error_Message_Generic;
        protected string Last_Error_Message_Value;
        protected bool Read_Only_Value;
        /// <summary>
        /// Filled either by the Values constructors or by set_defaults_max_min. Range checks read
        /// them only through get_max/get_min.
        /// </summary>
        protected uint default_max, default_min;

        /// <summary>
        /// Backing multicast delegates for the two events. They are null while nothing is
        /// subscribed.
        /// </summary>
        private Next_Changed_Delegate Next_ChangedEvent;
        private Operation_Delegate OperationEvent;

        /// <summary>
        /// In None and Values modes, Max_Min_Initialize binds these to get_max/get_min. In
        /// Delegates mode they hold the caller's functions.
        /// </summary>
        public Get_Limit_Delegate Max_Value;
        public Get_Limit_Delegate Min_Value;

        protected Max_Min_Init_Enum max_min_init_status;

        #endregion

        /// <summary>
        /// Reads the field at call time, so any later change to default_max or default_min shows up
        /// in range checks that go through Max_Value.
        /// </summary>
        protected uint get_max() { return this.default_max; }

        protected uint get_min() { return this.default_min; }

        #region Abstract members, implemented by the derived type

        /// <summary>
        /// The derived type supplies conversions to and from packets, strings and bytes, range
        /// checks, limit defaults and the first phase of commit and revert.
        /// </summary>
        public abstract void FromPacket(ref SV_Data_Message Message, byte message_offset);
        [return: MarshalAs(UnmanagedType.U1)]
        public abstract bool MatchesPacket(ref SV_Data_Message Message, byte message_offset);
        public abstract void ToPacket(ref SV_Data_Message Message, byte message_offset, Datum_Value_Enum which);
        public abstract void generate_ErrorMessage_Generic();
        public abstract string ToString(Datum_Value_Enum which);
        public abstract string ToString(Datum_Value_Enum which, string format);
        [return: MarshalAs(UnmanagedType.U1)]
        public abstract bool ConvertStringTo(string InputString, ref uint ConvertedInput, ref string Warning);
        [return: MarshalAs(UnmanagedType.U1)]
        public abstract bool FromString(string InputString);
        public abstract void FromBytes(byte[] ByteArray, ushort Offset);
        public abstract void ToBytes(byte[] ByteArray, ushort Offset, Datum_Value_Enum which);
        [return: MarshalAs(UnmanagedType.U1)]
        public abstract bool IsInRange(string InputString, ref string Error_Message);
        [return: MarshalAs(UnmanagedType.U1)]
        public abstract bool IsInRange(uint val, ref string Error_Message);
        [return: MarshalAs(UnmanagedType.U1)]
        public abstract bool IsInRange(uint val);
        [return: MarshalAs(UnmanagedType.U1)]
        protected abstract bool max_min_in_range_of();
        abstract public void set_defaults_max_min();
        /// <summary>
        /// Report through the pointer whether anything changed. Commit and Revert pass the address
        /// of a local bool.
        /// </summary>
        public abstract unsafe void Commit_postpone(bool* changed);
        public abstract unsafe void Revert_postpone(bool* changed);
        public abstract object Clone();

        #endregion

        #region Forwarding overloads

        /// <summary>
        /// A call that omits which value to write sends the committed Last_Value, not the pending
        /// one.
        /// </summary>
        public virtual void ToPacket(ref SV_Data_Message Message, byte message_offset)
        {
            ToPacket(ref Message, message_offset, Datum_Value_Enum.Last_Value);
        }

        /// <summary>
        /// Shows the committed value, not the pending edit.
        /// </summary>
        public override string ToString() { return this.ToString(Datum_Value_Enum.Last_Value); }

        public virtual string ToString(string format) { return this.ToString(Datum_Value_Enum.Last_Value, format); }

        public virtual void FromBytes(byte[] ByteArray)
        {
            FromBytes(ByteArray, (ushort)0);
        }

        public virtual void ToBytes(byte[] ByteArray, Datum_Value_Enum which)
        {
            ToBytes(ByteArray, (ushort)0, which);
        }

        /// <summary>
        /// Takes two hops: this overload passes offset 0, then the offset overload picks
        /// Last_Value.
        /// </summary>
        public virtual void ToBytes(byte[] ByteArray)
        {
            ToBytes(ByteArray, (ushort)0);
        }

        public virtual void ToBytes(byte[] ByteArray, ushort Offset)
        {
            ToBytes(ByteArray, Offset, Datum_Value_Enum.Last_Value);
        }

        #endregion

        #region Public Accessor Methods

        /// <summary>
        /// Synchronized accessors lock on the instance while combining or removing handlers.
        /// Delegate.Combine with a null current value simply yields the new handler.
        /// </summary>
        public virtual event Next_Changed_Delegate Next_Changed
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { Next_ChangedEvent = (Next_Changed_Delegate)Delegate.Combine(Next_ChangedEvent, value); }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { Next_ChangedEvent = (Next_Changed_Delegate)Delegate.Remove(Next_ChangedEvent, value); }
        }
        /// <summary>
        /// Does nothing when there are no subscribers. Handlers receive the datum itself.
        /// </summary>
        protected virtual void raise_Next_Changed(Datum_Convert_Interface value0) {
            if (Next_ChangedEvent != null) { Next_ChangedEvent(value0); }
        }

        /// <summary>
        /// In this class, Operation is raised only from Commit_finalize and Revert_finalize.
        /// </summary>
        public virtual event Operation_Delegate Operation
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { OperationEvent = (Operation_Delegate)Delegate.Combine(OperationEvent, value); }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { OperationEvent = (Operation_Delegate)Delegate.Remove(OperationEvent, value); }
        }
        protected virtual void raise_Operation(Datum_Convert_Interface value0, Operation_Enum value1) {
            if (OperationEvent != null) { OperationEvent(value0, value1); }
        }

        public virtual bool IsNextValid {
            [return: MarshalAs(UnmanagedType.U1)]
            get { return this.NextValid; }
        }

        public virtual bool IsLastValid {
            [return: MarshalAs(UnmanagedType.U1)]
            get { return this.LastValid; }
        }

        /// <summary>
        /// Initialize adds this size to the address to advance Globals.Next_Address.
        /// </summary>
        public virtual byte Data_Size { get { return 4; } }

        public virtual ushort Address { get { return this.The_Address; } }

        public virtual string Name { get { return this.The_Name; } }

        /// <summary>
        /// Compares values only and ignores the validity flags, whereas the postpone steps in
        /// UDWordDatumBase compare both.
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

        public virtual void Commit_finalize([MarshalAs(UnmanagedType.U1)]bool changed)
        {
            if (changed) { raise_Operation(this, Operation_Enum.Committed); }
        }

        public virtual void Revert_finalize([MarshalAs(UnmanagedType.U1)]bool changed)
        {
            if (changed) { raise_Operation(this, Operation_Enum.Reverted); }
        }

        /// <summary>
        /// Runs in two phases. Commit_postpone copies next into last and reports whether anything
        /// differed, then Commit_finalize raises Operation(Committed) only if it did. Committing
        /// twice in a row therefore raises at most once. Both phases are public, so a caller can
        /// run them separately.
        /// </summary>
        public virtual unsafe void Commit()
        {
            bool changed = false;
            this.Commit_postpone(&changed);
            this.Commit_finalize(changed);
        }

        /// <summary>
        /// The mirror of Commit: Revert copies last back into next and raises Operation(Reverted)
        /// only if anything differed.
        /// </summary>
        public virtual unsafe void Revert()
        {
            bool changed = false;
            this.Revert_postpone(&changed);
            this.Revert_finalize(changed);
        }

        /// <summary>
        /// The base version always returns false. UDWordDatumBase overrides it to compare the
        /// address and both values.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public virtual bool IsEqual(Datum_Convert_Interface Other)
        {
            return false;
        }

        /// <summary>
        /// Checks the exact runtime type first, so a derived IsEqual that casts Other to its own
        /// type only sees matching instances. Mixed datum types return false.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public virtual bool IsEqualTo(Datum_Convert_Interface Other)
        {
            if (this.GetType() != Other.GetType()) { return false; }
            return this.IsEqual(Other);
        }

        #endregion

        #region Constructors

        /// <summary>
        /// Six constructors, one for each pairing of address given or omitted with limits given as
        /// none, values or delegates. Constructors without an address use Globals.Next_Address, so
        /// consecutive datums are packed four bytes apart.
        /// </summary>
        public UintDatumBase(string Name1, [MarshalAs(UnmanagedType.U1)]bool Read_Only1)
        {
            this.The_Name = Name1;
            this.Read_Only_Value = Read_Only1;
            this.max_min_init_status = Max_Min_Init_Enum.None;
            this.Initialize(Globals.Next_Address);
        }

        public UintDatumBase(string Name1, System.ValueType Address1, [MarshalAs(UnmanagedType.U1)]bool Read_Only1)
        {
            this.The_Name = Name1;
            this.Read_Only_Value = Read_Only1;
            this.max_min_init_status = Max_Min_Init_Enum.None;
            this.Initialize(Address1);
        }

        /// <summary>
        /// Stores min and max before Initialize runs. Max_Min_Initialize then binds get_max/get_min
        /// without calling set_defaults_max_min, so the caller's limits are kept.
        /// </summary>
        public UintDatumBase(string Name1, uint min, uint max, [MarshalAs(UnmanagedType.U1)]bool Read_Only1)
        {
            this.The_Name = Name1;
            this.Read_Only_Value = Read_Only1;
            this.default_max = max;
            this.default_min = min;
            this.max_min_init_status = Max_Min_Init_Enum.Values;
            this.Initialize(Globals.Next_Address);
        }

        public UintDatumBase(string Name1, System.ValueType Address1, uint min, uint max, [MarshalAs(UnmanagedType.U1)]bool Read_Only1)
        {
            this.The_Name = Name1;
            this.Read_Only_Value = Read_Only1;
            this.default_max = max;
            this.default_min = min;
            this.max_min_init_status = Max_Min_Init_Enum.Values;
            this.Initialize(Address1);
        }

        /// <summary>
        /// Max_Min_Initialize still fills the default fields in this mode but leaves these caller
        /// delegates bound.
        /// </summary>
        public UintDatumBase(string Name1, Get_Limit_Delegate min, Get_Limit_Delegate max, [MarshalAs(UnmanagedType.U1)]bool Read_Only1)
        {
            this.The_Name = Name1;
            this.Read_Only_Value = Read_Only1;
            this.Max_Value = max;
            this.Min_Value = min;
            this.max_min_init_status = Max_Min_Init_Enum.Delegates;
            this.Initialize(Globals.Next_Address);
        }

        public UintDatumBase(string Name1, System.ValueType Address1, Get_Limit_Delegate min, Get_Limit_Delegate max, [MarshalAs(UnmanagedType.U1)]bool Read_Only1)
        {
            this.The_Name = Name1;
            this.Read_Only_Value = Read_Only1;
            this.Max_Value = max;
            this.Min_Value = min;
            this.max_min_init_status = Max_Min_Init_Enum.Delegates;
            this.Initialize(Address1);
        }

        /// <summary>
        /// The order of steps matters: limits must be bound before generate_ErrorMessage_Generic,
        /// because the derived version calls Min_Value() and Max_Value().
        /// </summary>
        protected void Initialize(System.ValueType Address1) {
            this.NextValid = false;
            this.LastValid = false;
            // A null boxed address gives address 0 and leaves Globals.Next_Address unchanged.
            if (Address1 == null) {
                this.The_Address = 0;
            }
            else {
                // Unboxing needs the boxed value to be exactly a ushort, otherwise it throws
                // InvalidCastException. For example, address 10 gives The_Address 10 and
                // Next_Address 14. The sum is cast back to ushort, so 65534 + 4 wraps to 2.
                this.The_Address = (ushort)Address1;
                int sz = this.Data_Size;
                Globals.Next_Address = (ushort)((ushort)Address1 + sz);
            }
            this.Last_Error_Message_Value = "";
            this.Max_Min_Initialize();
            // UDWordDatumBase returns true here. A false result throws an ApplicationException
            // with no message.
            if (!max_min_in_range_of())
                throw new System.ApplicationException();
            this.generate_ErrorMessage_Generic();
        }

        /// <summary>
        /// For UDWordDatumBase, None mode gives the range 0 to uint.MaxValue.
        /// </summary>
        protected virtual void Max_Min_Initialize() {
            switch (this.max_min_init_status) {
                case (Max_Min_Init_Enum.None):
                    this.set_defaults_max_min();
                    this.Max_Value = this.get_max;
                    this.Min_Value = this.get_min;
                    break;
                case (Max_Min_Init_Enum.Values):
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
