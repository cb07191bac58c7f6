/*
 * Holds one signed 16-bit datum with two value slots, their validity flags, a name, a read-only
 * flag, a stream address and a minimum/maximum pair, and leaves conversion, packet, byte and range
 * work to derived types. Every constructor stores the name, the read-only flag and the limit mode,
 * then calls Initialize. Initialize assigns the address, advances Globals.Next_Address past this
 * datum, wires the limit delegates, and runs the derived range check and message generation.
 * Commit and Revert pass a pointer to a local flag to the derived postpone step, then call the
 * finalize step, which raises Operation only if that flag was set. The convenience overloads near
 * the end supply offset 0 or the Last_Value slot before calling the abstract versions.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using ds30Loader;
using System.Runtime.InteropServices;

namespace SellaLia
{
    /// <summary>
    /// Machinery common to the Int16 datum types.
    /// It is not intended to be used directly, create an instance of a derived type.
    /// </summary> 
    public abstract partial class DatumBase_Int16 : Datum_Convert_Interface
    {
        #region Pure_Virtual

        /// <summary>
        /// Derived types report a change by writing through the pointer; Commit and Revert pass a
        /// local that starts false, so leaving it untouched means no event.
        /// </summary>
        public abstract unsafe void Commit_postpone(bool *changed);
        public abstract unsafe void Revert_postpone(bool *changed);
        public abstract object Clone();


        public abstract void FromPacket(ref SV_Data_Message Message, byte message_offset);
        /// <summary>
        /// The MarshalAs U1 attributes on bool members give them a one-byte representation when
        /// marshalled.
        /// </summary>
        [return: MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
        public abstract bool MatchesPacket(ref SV_Data_Message Message, byte message_offset);
        public abstract void ToPacket(ref SV_Data_Message Message, byte message_offset, Datum_Value_Enum which);

        public abstract string ToString(Datum_Value_Enum which);
        public abstract string ToString(Datum_Value_Enum which, string format);
        [return: MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
        public abstract bool ConvertStringTo(string InputString, ref Int16 ConvertedInput, ref string Warning);
        [return: MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
        public abstract bool FromString(string InputString);
        public abstract void FromBytes(byte[] ByteArray, UInt16 Offset);
        public abstract void ToBytes( byte[] ByteArray, UInt16 Offset, Datum_Value_Enum which);


        [return: MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
        public abstract bool IsInRange(string InputString, ref string Error_Message);
        [return: MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
        public abstract bool IsInRange(Int16 val, ref string Error_Message);
        [return: MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
        public abstract bool IsInRange(Int16 val);

        /// <summary>
        /// Initialize and Set_Min_Max call this right after the limits change; a false result makes
        /// them throw ApplicationException.
        /// </summary>
        [return: MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
        protected abstract bool max_min_in_range_of();
        /// <summary>
        /// Max_Min_Initialize calls this in the None and Delegates modes from inside the base
        /// constructor, so an override can rely only on field initializers, not on the derived
        /// constructor body.
        /// </summary>
        public abstract void set_defaults_max_min();
        public abstract void generate_ErrorMessage_Generic();

        #endregion Pure_Virtual

        #region Attributes
        /// <summary>
        /// Initialize clears both flags; nothing in this class sets them true.
        /// </summary>
        protected bool NextValid;
        protected bool LastValid;
        /// <summary>
        /// The two value slots; DidChange compares them directly and ignores the validity flags.
        /// </summary>
        protected Int16 The_Next_Value;
        protected Int16 The_Last_Value;
        /// <summary>
        /// Byte position in the data stream, fixed by Initialize; it is 0 when a null address was
        /// supplied.
        /// </summary>
        protected UInt16 The_Address;
        protected string The_Name;
        /// <summary>
        /// Error_Message_Generic is filled by generate_ErrorMessage_Generic;
        /// Last_Error_Message_Value starts empty and is exposed through Last_Error_Message.
        /// </summary>
        protected string Error_Message_Generic;
        protected string Last_Error_Message_Value;
        protected bool Read_Only_Value;
        /// <summary>
        /// Fixed limits: set by the min/max constructors, otherwise by set_defaults_max_min, and
        /// read back by get_max and get_min.
        /// </summary>
        protected Int16 default_max, default_min;

        #endregion Attributes

        #region Constructors

        /// <summary>
        /// Takes the address from Globals.Next_Address, so datums built this way one after another
        /// are laid out back to back.
        /// </summary>
        public DatumBase_Int16(string Name1, [MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool Read_Only1)
        {
            The_Name = Name1;
            Read_Only_Value = Read_Only1;
            max_min_init_status = Max_Min_Init_Enum.None;

            Initialize(Globals.Next_Address);
        }

        /// <summary>
        /// Address1 must be null or a boxed UInt16; null gives address 0 and leaves
        /// Globals.Next_Address untouched.
        /// </summary>
        public DatumBase_Int16(string Name1, ValueType Address1, [MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool Read_Only1)
        {
            The_Name = Name1;
            Read_Only_Value = Read_Only1;
            max_min_init_status = Max_Min_Init_Enum.None;

            Initialize(Address1);
        }

        /// <summary>
        /// Values mode stores min and max before Initialize; Max_Min_Initialize then wraps them in
        /// get_min/get_max and skips set_defaults_max_min, so they are kept.
        /// </summary>
        public DatumBase_Int16(string Name1, Int16 min, Int16 max, [MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool Read_Only1)
        {
            The_Name = Name1;
            Read_Only_Value = Read_Only1;
            default_max = max;
            default_min = min;
            max_min_init_status = Max_Min_Init_Enum.Values;

            Initialize(Globals.Next_Address);
        }

        public DatumBase_Int16(string Name1, ValueType Address1, Int16 min, Int16 max, [MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool Read_Only1)
        {
            The_Name = Name1;
            Read_Only_Value = Read_Only1;
            default_max = max;
            default_min = min;
            max_min_init_status = Max_Min_Init_Enum.Values;

            Initialize(Address1);
        }

        /// <summary>
        /// Delegates mode keeps the supplied delegates as the active limits, while
        /// set_defaults_max_min still fills default_max and default_min for Default_Maximum and
        /// Default_Minimum.
        /// </summary>
        public DatumBase_Int16(string Name1, Get_Limit_Delegate min, Get_Limit_Delegate max, [MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool Read_Only1)
        {
            The_Name = Name1;
            Read_Only_Value = Read_Only1;
            Max_Value = max;
            Min_Value = min;
            max_min_init_status = Max_Min_Init_Enum.Delegates;

            Initialize(Globals.Next_Address);
        }

        public DatumBase_Int16(string Name1, ValueType Address1, Get_Limit_Delegate min, Get_Limit_Delegate max, [MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool Read_Only1)
        {
            The_Name = Name1;
            Read_Only_Value = Read_Only1;
            Max_Value = max;
            Min_Value = min;
            max_min_init_status = Max_Min_Init_Enum.Delegates;

            Initialize(Address1);
        }

        /// <summary>
        /// Every constructor calls this last, because Max_Min_Initialize and the range check depend
        /// on the name, flag and limit mode stored just before.
        /// </summary>
        protected void Initialize(ValueType Address1)
        {
            NextValid = false;
            LastValid = false;

            if (Address1 == null)
            {
                The_Address = 0;
            }
            else
            {
                // The unbox needs Address1 to hold exactly a UInt16, or it throws
                // InvalidCastException. Data_Size is virtual, so an override sets the stride:
                // Address1 = 10 with the default size 2 makes Globals.Next_Address 12.
                UInt16 size;

                // the address is the '(address_t)(void *)Address1'.  which is a updated index.
                The_Address = (UInt16)Address1;

                // make sure to update the Globals.Next_Address' element in case this
                // is the last element in the chain.
                size = Data_Size;
                Globals.Next_Address = (UInt16)((UInt16)Address1 + size);
            }

            Last_Error_Message_Value = "";
            // Runs before max_min_in_range_of so the derived check sees the limits for the chosen
            // mode.
            Max_Min_Initialize();

            // A failing check throws ApplicationException, so no object is produced, yet
            // Globals.Next_Address has already been advanced.
            if (!max_min_in_range_of())
                throw new ApplicationException();
            // The generic error message is built only after the limits pass the check.
            generate_ErrorMessage_Generic();
        }

        /// <summary>
        /// Records which constructor form supplied the limits; Max_Min_Initialize branches on it
        /// and Set_Min_Max rewrites it.
        /// </summary>
        protected enum Max_Min_Init_Enum : byte
        {
            None = 0,
            Values = 1,
            Delegates = 2,
        }
        protected Max_Min_Init_Enum max_min_init_status;
        #endregion Constructors

        #region Delegates

        public delegate Int16 Get_Limit_Delegate();
        /// <summary>
        /// Max_Min_Initialize points these at get_max/get_min in the None and Values modes;
        /// Set_Min_Max may replace either one.
        /// </summary>
        public Get_Limit_Delegate Max_Value;
        public Get_Limit_Delegate Min_Value;

        private Next_Changed_Delegate Next_ChangedEvent;
        /// <summary>
        /// The add and remove accessors are marked Synchronized, so they lock on the instance and
        /// concurrent subscribers cannot lose each other's Combine or Remove.
        /// </summary>
        public virtual event Next_Changed_Delegate Next_Changed
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add { Next_ChangedEvent = (Next_Changed_Delegate)System.Delegate.Combine(Next_ChangedEvent, value); }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove { Next_ChangedEvent = (Next_Changed_Delegate)System.Delegate.Remove(Next_ChangedEvent, value); }
        }

        protected virtual void raise_Next_Changed(Datum_Convert_Interface value0)
        {
            // Copying the field first means a handler removed on another thread between the null
            // test and the call cannot leave a null delegate to invoke.
            Next_Changed_Delegate thisEvent = Next_ChangedEvent;
            if (thisEvent != null)
            {
                thisEvent(value0);
            }
        }

        private Operation_Delegate OperationEvent;
        public virtual event Operation_Delegate Operation
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add { OperationEvent = (Operation_Delegate)System.Delegate.Combine(OperationEvent, value); }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove { OperationEvent = (Operation_Delegate)System.Delegate.Remove(OperationEvent, value); }
        }


        /// <summary>
        /// Commit_finalize and Revert_finalize call this with Committed or Reverted respectively.
        /// </summary>
        protected virtual void raise_Operation(Datum_Convert_Interface value0, Operation_Enum value1)
        {
            // Same local copy as raise_Next_Changed, for the same reason.
            Operation_Delegate thisEvent = OperationEvent;
            if (thisEvent != null)
            {
                thisEvent(value0, value1);
            }
        }

        #endregion Delegates

        #region Properties

        /// <summary>
        /// Returns the stored default fields, not the active Max_Value/Min_Value delegates, so
        /// after Set_Min_Max it can differ from the limits in force.
        /// </summary>
        public virtual short Default_Maximum
        {
            get { return default_max; }
        }
        public virtual short Default_Minimum
        {
            get { return default_min; }
        }


        public virtual bool IsNextValid
        {
            [return: MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
            get
            {
                return NextValid;
            }
        }

        public virtual bool IsLastValid
        {
            [return: MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
            get
            {
                return LastValid;
            }
        }
        /// <summary>
        /// The size of this element in the data stream.  In bytes.
        /// Can be overridden.  2 is the default for most types.
        /// </summary>
        public virtual byte Data_Size
        {
            // Initialize adds this to the address to advance Globals.Next_Address, so an override
            // changes where the following datum starts.
            get
            {
                return 2;
            }
        }

        public virtual UInt16 Address
        {
            get
            {
                return The_Address;
            }
        }

        public virtual string Name
        {
            get
            {
                return The_Name;
            }
        }

        
        public virtual bool DidChange
        {
            [return: MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
            get
            {
                // True whenever the two slots differ, whatever IsNextValid or IsLastValid report.
                return (The_Next_Value != The_Last_Value ? true : false);
            }
        }


        public virtual bool Read_Only
        {
            [return: MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
            get
            {
                return Read_Only_Value;
            }
            // The setter only stores the flag; nothing in this class checks it.
            [param: MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
            set
            {
                Read_Only_Value = value;
            }
        }
        public virtual string Last_Error_Message
        {
            get
            {
                return Last_Error_Message_Value;
            }
        }

        #endregion Properties


        #region Member_Methods

        /// <summary>
        /// Unchanged commits raise nothing; Operation fires only when the postpone step reported a
        /// change.
        /// </summary>
        public virtual void Commit_finalize([MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool changed)
        {
            if (changed)
            {
                raise_Operation(this, Operation_Enum.Committed);
            }
        }
        public virtual void Revert_finalize([MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool changed)
        {
            if (changed)
            {
                raise_Operation(this, Operation_Enum.Reverted);
            }
        }

        /// <summary>
        /// Both halves are public, so a caller can run the postpone step on several datums and
        /// finalize each afterwards.
        /// </summary>
        public virtual unsafe void Commit()
        {
            bool changed = false;
            // The pointer targets a stack local that is valid only during this call, so the
            // postpone step must not keep it.
            Commit_postpone(&changed);
            Commit_finalize(changed);
        }

        public virtual unsafe void Revert()
        {
            bool changed = false;
            Revert_postpone(&changed);
            Revert_finalize(changed);
        }
        

        #endregion Member_Methods

        #region Operator_Members
        /// <summary>
        /// Since some datum types are subtypes of others, this will simply
        /// return false.
        /// The types with this type (where relevant) will override this function
        /// to make a complete comparison.
        /// </summary>
        /// <param name="Other"></param>
        /// <returns></returns>
        [return: MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
        public virtual bool IsEqual(Datum_Convert_Interface Other)
        {
            // With the base version, IsEqualTo is false for any type that does not override
            // IsEqual, even when comparing an instance with itself.
            return false;
        }

        /// <summary>
        /// Like IsEqual, only returns false if the types differ.
        /// Then executes IsEqual(Other)
        /// </summary>
        /// <param name="Other"></param>
        /// <returns></returns>
        [return: MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
        public virtual bool IsEqualTo(Datum_Convert_Interface Other)
        {
            // Other must not be null, since GetType is called on it; the types must match exactly,
            // so a derived type never equals its base type here.
            if (this.GetType() != Other.GetType())
            {
                return false;
            }
            return IsEqual(Other);
        }
        #endregion Operator_Members

        #region Implementation

        /// <summary>
        /// Use this to override the programmed 'defaults' as you instantiate
        /// each *_Datum instance.
        /// </summary>
        /// <param name="Min_Val"></param>
        /// <param name="Max_Val"></param>
        public virtual void Set_Min_Max(Get_Limit_Delegate Min_Val, Get_Limit_Delegate Max_Val)
        {
            // The status is reset first; if both arguments are null it stays None, the existing
            // delegates are kept, and no range check or message rebuild runs.
            max_min_init_status = Max_Min_Init_Enum.None;

            // If they send in 'null's, we cannot modify the delegates
            // which means the range is fixed as per the "default_max, default_min" scenario.
            if (Max_Val != null || Min_Val != null)
            {
                // A null argument leaves that side's current delegate in place, which may still be
                // get_max or get_min reading the default fields.
                if (Max_Val != null)
                    Max_Value = Max_Val;

                if (Min_Val != null)
                    Min_Value = Min_Val;

                max_min_init_status = Max_Min_Init_Enum.Delegates;

                // As in Initialize, invalid limits throw ApplicationException, but by then the new
                // delegates are already assigned.
                if (!max_min_in_range_of())
                    throw new ApplicationException();
                generate_ErrorMessage_Generic();
                
            }

        }

        /// <summary>
        /// Use ushort Address for Index
        /// </summary>
        public virtual void ToPacket(ref SV_Data_Message Message, byte message_offset)
        {
            // The overloads without a slot argument use Last_Value; those without an offset use 0.
            ToPacket(ref Message, message_offset, Datum_Value_Enum.Last_Value);
        }

        public override string ToString()
        {
            return ToString(Datum_Value_Enum.Last_Value);
        }

        public virtual string ToString(string format)
        {
            return ToString(Datum_Value_Enum.Last_Value, format);
        }

        public virtual void FromBytes(byte[] ByteArray)
        {
            FromBytes(ByteArray, 0);
        }

        public virtual void ToBytes(byte[] ByteArray, Datum_Value_Enum which)
        {
            ToBytes(ByteArray, 0, which);
        }

        public virtual void ToBytes(byte[] ByteArray)
        {
            // The cast selects the UInt16 Offset overload, because a bare 0 could also convert to
            // Datum_Value_Enum.
            ToBytes(ByteArray, (UInt16)0);
        }

        public virtual void ToBytes(byte[] ByteArray, UInt16 Offset)
        {
            ToBytes(ByteArray, Offset, Datum_Value_Enum.Last_Value);
        }



        /// <summary>
        /// Called only from Initialize.
        /// </summary>
        protected virtual void Max_Min_Initialize()
        {
            switch (max_min_init_status)
            {
                // None: the derived defaults fill default_max/default_min, and the delegates then
                // read those fields.
                case Max_Min_Init_Enum.None:
                    // make sure we happen to have some default min_max.
                    set_defaults_max_min();

                    // The default's no matter what will be the 'method delegate'
                    // save someone from creating their own
                    Max_Value = new Get_Limit_Delegate(get_max);
                    Min_Value = new Get_Limit_Delegate(get_min);
                    break;
                // Values: the constructor already stored default_max/default_min, so
                // set_defaults_max_min is skipped to keep them.
                case Max_Min_Init_Enum.Values:
                    Max_Value = new Get_Limit_Delegate(get_max);
                    Min_Value = new Get_Limit_Delegate(get_min);
                    break;
                // Delegates: the supplied delegates stay, and the defaults are still set so
                // Default_Maximum and Default_Minimum return the derived defaults.
                case Max_Min_Init_Enum.Delegates:
                    set_defaults_max_min();
                    break;
            }
        }

        /// <summary>
        /// Targets of the default delegates; they read the fields on every call, so later changes
        /// to default_max/default_min show through.
        /// </summary>
        protected short get_max()
        {
            return (default_max);
        }

        protected short get_min()
        {
            return (default_min);
        }

        #endregion Implementation
    }
}
