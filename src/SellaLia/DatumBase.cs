/*
 * Abstract base for a named, addressed numeric datum that holds a pending "next" value and a
 * committed "last" value, with limits and change events. Each constructor records the name, the
 * read-only flag and one of three limit sources, then calls Initialize, which assigns an address,
 * advances the shared Globals.Next_Address by Data_Size and resolves the limits. Commit and Revert
 * run in two phases: the subclass postpone step reports through a bool pointer whether anything
 * changed, and the finalize step raises Operation only in that case. Limits are read through the
 * Max_Value and Min_Value delegates. These point either at the stored defaults or at functions the
 * caller supplies. If max_min_in_range_of rejects the limits, construction throws.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;

namespace SellaLia
{
    public abstract class DatumBase : Datum_Convert_Interface
    {
        /// <summary>
        /// Both validity flags start false in Initialize. In this class they are only read back
        /// through IsNextValid and IsLastValid.
        /// </summary>
        protected bool NextValid;
        protected bool LastValid;
        /// <summary>
        /// DidChange compares the pending value with the committed one.
        /// </summary>
        protected double The_Next_Value;
        protected double The_Last_Value;
        /// <summary>
        /// Zero when a constructor is given a null address. Otherwise it is the unboxed ushort that
        /// was passed in.
        /// </summary>
        protected ushort The_Address;
        protected string The_Name;
        protected string Error_Message_Generic;
        protected string Last_Error_Message_Value;
        protected bool Read_Only_Value;
        /// <summary>
        /// Filled either by the min/max constructors or by set_defaults_max_min. get_max and
        /// get_min return these fields when no caller delegates are in use.
        /// </summary>
        protected double default_max;
        protected double default_min;
        /// <summary>
        /// Backing fields for the two events. They are replaced with new combined delegates by the
        /// synchronized add and remove accessors.
        /// </summary>
        private Next_Changed_Delegate next_Changed_Handler;
        private Operation_Delegate operation_Handler;
        /// <summary>
        /// These are public, so callers can also replace them directly without passing through the
        /// range check in Set_Min_Max.
        /// </summary>
        public DatumBase.Get_Limit_Delegate Max_Value;
        public DatumBase.Get_Limit_Delegate Min_Value;
        /// <summary>
        /// Records which limit source was given, so Max_Min_Initialize knows whether to bind the
        /// defaults or keep the caller delegates.
        /// </summary>
        protected DatumBase.Max_Min_Init_Enum max_min_init_status;
        /// <summary>
        /// Commit passes the address of a local bool that starts false, and Commit_finalize raises
        /// Operation only if that bool is true afterwards.
        /// </summary>
        public abstract unsafe void Commit_postpone(bool* changed);

        public abstract unsafe void Revert_postpone(bool* changed);

        public abstract object Clone();

        public abstract void FromPacket(ref SV_Data_Message Message, byte message_offset);

        public abstract bool MatchesPacket(ref SV_Data_Message Message, byte message_offset);

        public abstract void ToPacket(ref SV_Data_Message Message, byte message_offset, Datum_Value_Enum which);

        public abstract string ToString(Datum_Value_Enum which);

        public abstract string ToString(Datum_Value_Enum which, string format);

        public abstract bool ConvertStringTo(string InputString, ref double ConvertedInput, ref string Warning);

        public abstract bool FromString(string InputString);

        public abstract void FromBytes(byte[] ByteArray, ushort Offset);

        public abstract void ToBytes(byte[] ByteArray, ushort Offset, Datum_Value_Enum which);

        public abstract bool IsInRange(string InputString, ref string Error_Message);

        public abstract bool IsInRange(double val, ref string Error_Message);

        public abstract bool IsInRange(double val);

        /// <summary>
        /// A false result makes Initialize_Max_Min and Set_Min_Max throw ApplicationException.
        /// </summary>
        protected abstract bool max_min_in_range_of();

        public abstract void set_defaults_max_min();

        public abstract void generate_ErrorMessage_Generic();

        protected double get_max()
        {
            return default_max;
        }

        protected double get_min()
        {
            return default_min;
        }

        /// <summary>Notifies others when this has changed
        /// </summary>
        public virtual event Next_Changed_Delegate Next_Changed
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                // Synchronized locks on the instance, so concurrent subscribes and unsubscribes
                // cannot overwrite each other's combined delegate.
                this.next_Changed_Handler = (Next_Changed_Delegate)Delegate.Combine((Delegate)this.next_Changed_Handler, (Delegate)value);
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                this.next_Changed_Handler = (Next_Changed_Delegate)Delegate.Remove((Delegate)this.next_Changed_Handler, (Delegate)value);
            }
        }


        [SpecialName]
        protected virtual void raise_Next_Changed(Datum_Convert_Interface value0)
        {
            // Copying the handler to a local first means a concurrent unsubscribe between the null
            // check and the call cannot leave a null to invoke.
            Next_Changed_Delegate changedDelegate = this.next_Changed_Handler;
            if (changedDelegate == null)
                return;
            changedDelegate(value0);
        }

        ///// <summary>Notifies others when a type operation (like commit or revert) has completed
        ///// </summary>
        public virtual event Operation_Delegate Operation
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                this.operation_Handler = (Operation_Delegate)Delegate.Combine((Delegate)this.operation_Handler, (Delegate)value);
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                this.operation_Handler = (Operation_Delegate)Delegate.Remove((Delegate)this.operation_Handler, (Delegate)value);
            }
        }


        [SpecialName]
        protected virtual void raise_Operation(Datum_Convert_Interface value0, Operation_Enum value1)
        {
            Operation_Delegate operationDelegate = this.operation_Handler;
            if (operationDelegate == null)
                return;
            operationDelegate(value0, value1);
        }


        public virtual double Default_Maximum
        {
            get
            {
                return this.default_max;
            }
        }

        public virtual double Default_Minimum
        {
            get
            {
                return this.default_min;
            }
        }

        public virtual bool IsNextValid
        {
            get
            {
                return this.NextValid;
            }
        }

        public virtual bool IsLastValid
        {
            get
            {
                return this.LastValid;
            }
        }

        public virtual byte Data_Size
        {
            get
            {
                // Eight bytes, the size of a double. Initialize advances Globals.Next_Address by
                // this amount, so an address of 10 leaves the next free address at 18.
                return (byte)8;
            }
        }

        public virtual ushort Address
        {
            get
            {
                return this.The_Address;
            }
        }

        public virtual string Name
        {
            get
            {
                return this.The_Name;
            }
        }

        public virtual bool DidChange
        {
            get
            {
                return this.The_Next_Value != this.The_Last_Value;
            }
        }

        public virtual bool Read_Only
        {
            get
            {
                return this.Read_Only_Value;
            }
            set
            {
                this.Read_Only_Value = value;
            }
        }

        public virtual string Last_Error_Message
        {
            get
            {
                return this.Last_Error_Message_Value;
            }
        }

        /// <summary>Commit all the datum to "Last"
        /// </summary>
        public virtual void Commit_finalize(bool changed)
        {
            // When the postpone step reported no change, no event is raised.
            if (!changed)
                return;
            raise_Operation(this, Operation_Enum.Committed);
        }

        /// <summary>Rollback next value to be the same as last.
        /// </summary>
        public virtual void Revert_finalize(bool changed)
        {
            if (!changed)
                return;
            raise_Operation(this, Operation_Enum.Reverted);
        }

        public virtual unsafe void Commit()
        {
            bool changed = false;
            // The postpone step must run before finalize, because finalize relies on the changed
            // flag that postpone sets.
            this.Commit_postpone(&changed);
            this.Commit_finalize(changed);
        }

        public virtual unsafe void Revert()
        {
            bool changed = false;
            this.Revert_postpone(&changed);
            this.Revert_finalize(changed);
        }

        public virtual bool IsEqual(Datum_Convert_Interface Other)
        {
            // The base version reports false, so IsEqualTo is false for any subclass that does not
            // override it.
            return false;
        }

        public virtual bool IsEqualTo(Datum_Convert_Interface Other)
        {
            // This requires the exact same runtime type, so a datum is never equal to one of a
            // different subclass. Passing a null Other throws at GetType.
            if (GetType() != Other.GetType())
                return false;
            return IsEqual(Other);
        }

        /// <summary>Allow run-time change of the min and max methods.
        /// </summary>
        public virtual void Set_Min_Max(DatumBase.Get_Limit_Delegate Min_Val, DatumBase.Get_Limit_Delegate Max_Val)
        {
            // The status is reset first. If both arguments are null, it stays None while the
            // existing delegates are kept unchanged.
            this.max_min_init_status = DatumBase.Max_Min_Init_Enum.None;
            // This is true when at least one argument is non-null. A null argument leaves its
            // current delegate in place, so only one limit can be replaced.
            if (!((MulticastDelegate)Max_Val == (MulticastDelegate)null) || !((MulticastDelegate)Min_Val == (MulticastDelegate)null))
            {
                if (Max_Val != null)
                    this.Max_Value = Max_Val;
                if (Min_Val != null)
                    this.Min_Value = Min_Val;
                this.max_min_init_status = DatumBase.Max_Min_Init_Enum.Delegates;
                // The new delegates are already assigned when the check runs, so they remain in
                // place even if the exception is thrown.
                if (!this.max_min_in_range_of())
                    throw new ApplicationException();
                this.generate_ErrorMessage_Generic();
            }
        }

        public virtual void ToPacket(ref SV_Data_Message Message, byte message_offset)
        {
            // The overloads without a value selector use the committed Last_Value, and those
            // without an offset use offset zero.
            this.ToPacket(ref Message, message_offset, Datum_Value_Enum.Last_Value);
        }

        public override string ToString()
        {
            return this.ToString(Datum_Value_Enum.Last_Value);
        }

        public virtual string ToString(string format)
        {
            return this.ToString(Datum_Value_Enum.Last_Value, format);
        }

        public virtual void FromBytes(byte[] ByteArray)
        {
            this.FromBytes(ByteArray, (ushort)0);
        }

        public virtual void ToBytes(byte[] ByteArray, Datum_Value_Enum which)
        {
            this.ToBytes(ByteArray, (ushort)0, which);
        }

        public virtual void ToBytes(byte[] ByteArray)
        {
            this.ToBytes(ByteArray, (ushort)0);
        }

        public virtual void ToBytes(byte[] ByteArray, ushort Offset)
        {
            this.ToBytes(ByteArray, Offset, Datum_Value_Enum.Last_Value);
        }


        protected virtual void Max_Min_Initialize()
        {
            switch (this.max_min_init_status)
            {
                // With no limit source given, the subclass sets the defaults and the delegates
                // read them.
                case DatumBase.Max_Min_Init_Enum.None:
                    this.set_defaults_max_min();
                    this.Max_Value = new DatumBase.Get_Limit_Delegate(this.get_max);
                    this.Min_Value = new DatumBase.Get_Limit_Delegate(this.get_min);
                    break;
                // Values supplied to the constructor are kept, and the delegates are bound to
                // them.
                case DatumBase.Max_Min_Init_Enum.Values:
                    this.Max_Value = new DatumBase.Get_Limit_Delegate(this.get_max);
                    this.Min_Value = new DatumBase.Get_Limit_Delegate(this.get_min);
                    break;
                // Caller delegates are kept, but set_defaults_max_min still runs, so the default
                // fields and Default_Maximum/Default_Minimum are filled as well.
                case DatumBase.Max_Min_Init_Enum.Delegates:
                    this.set_defaults_max_min();
                    break;
            }
        }

        public DatumBase(string Name1, bool Read_Only1)
        {
            this.The_Name = Name1;
            this.Read_Only_Value = Read_Only1;
            this.max_min_init_status = DatumBase.Max_Min_Init_Enum.None;
            // Initialize calls the abstract limit methods from inside the base constructor, before
            // any derived constructor body has run. Those methods therefore see derived fields
            // only as their initializers left them.
            this.Initialize(Globals.Next_Address);
        }

        public DatumBase(string Name1, ValueType Address1, bool Read_Only1)
        {
            this.The_Name = Name1;
            this.Read_Only_Value = Read_Only1;
            this.max_min_init_status = DatumBase.Max_Min_Init_Enum.None;
            this.Initialize(Address1);
        }

        public DatumBase(string Name1, double min, double max, bool Read_Only1)
        {
            this.The_Name = Name1;
            this.Read_Only_Value = Read_Only1;
            this.default_max = max;
            this.default_min = min;
            this.max_min_init_status = DatumBase.Max_Min_Init_Enum.Values;
            this.Initialize(Globals.Next_Address);
        }

        public DatumBase(string Name1, ValueType Address1, double min, double max, bool Read_Only1)
        {
            this.The_Name = Name1;
            this.Read_Only_Value = Read_Only1;
            this.default_max = max;
            this.default_min = min;
            this.max_min_init_status = DatumBase.Max_Min_Init_Enum.Values;
            this.Initialize(Address1);
        }

        public DatumBase(string Name1, DatumBase.Get_Limit_Delegate min, DatumBase.Get_Limit_Delegate max, bool Read_Only1)
        {
            this.The_Name = Name1;
            this.Read_Only_Value = Read_Only1;
            this.Max_Value = max;
            this.Min_Value = min;
            this.max_min_init_status = DatumBase.Max_Min_Init_Enum.Delegates;
            this.Initialize(Globals.Next_Address);
        }

        public DatumBase(string Name1, ValueType Address1, DatumBase.Get_Limit_Delegate min, DatumBase.Get_Limit_Delegate max, bool Read_Only1)
        {
            this.The_Name = Name1;
            this.Read_Only_Value = Read_Only1;
            this.Max_Value = max;
            this.Min_Value = min;
            this.max_min_init_status = DatumBase.Max_Min_Init_Enum.Delegates;
            this.Initialize(Address1);
        }

        protected void Initialize(ValueType Address1)
        {
            this.NextValid = false;
            this.LastValid = false;
            // A null address sets the address to 0 and leaves Globals.Next_Address untouched.
            if (Address1 == null)
            {
                this.The_Address = (ushort)0;
            }
            else
            {
                // Unboxing requires a boxed ushort. Any other boxed type, such as an int, throws
                // InvalidCastException. For example, passing (ushort)100 gives an address of 100
                // and a next address of 108.
                this.The_Address = (ushort)Address1;
                // The sum is computed as an int and then cast back. In an unchecked context, 65532
                // + 8 wraps to 4.
                Globals.Next_Address = (ushort)((ushort)Address1 + this.Data_Size);
            }
            // Starts the error message empty, so Last_Error_Message is never null after
            // construction.
            this.Last_Error_Message_Value = "";
            this.Initialize_Max_Min();
        }

        // Works the limits out; the fractional types call it again once their fractional_digits is set.
        protected void Initialize_Max_Min()
        {
            // The order matters. Limits must be resolved before they are validated, and the
            // generic error message is built from limits that have already been validated.
            this.Max_Min_Initialize();
            if (!this.max_min_in_range_of())
                throw new ApplicationException();
            this.generate_ErrorMessage_Generic();
        }

        /// <summary>
        /// Takes no arguments, so a limit can be recomputed on every call rather than fixed when
        /// the datum is built.
        /// </summary>
        public delegate double Get_Limit_Delegate();

        /// <summary>
        /// The three ways limits reach a datum: subclass defaults, constructor values or caller
        /// delegates.
        /// </summary>
        protected enum Max_Min_Init_Enum : byte
        {
            None,
            Values,
            Delegates,
        }
    }
}
