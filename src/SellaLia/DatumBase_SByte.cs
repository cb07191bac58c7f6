/*
 * Holds one signed 8-bit datum with the same structure as the 16-bit base: two sbyte value slots
 * with validity flags, a name, a read-only flag, a stream address, and a limit pair held in fields
 * or behind delegates. Each constructor stores the name, the flag and the limit mode, then calls
 * Initialize. Initialize places the datum at its address, advances Globals.Next_Address by one
 * byte, wires the limit delegates, and runs the derived range check and message generation. Commit
 * and Revert pass a local flag to the derived postpone step and raise Operation from the finalize
 * step only if it was set. Derived types supply conversion, packet, byte and range logic through
 * the abstract members at the end.
 */
using System;
using System.Runtime.InteropServices;

namespace SellaLia
{
  public abstract partial class DatumBase_SByte : Datum_Convert_Interface
  {
    protected Boolean NextValid;
    protected Boolean LastValid;
    /// <summary>
    /// Value slots compared by DidChange; default_max and default_min are the fixed limits that
    /// get_max and get_min return.
    /// </summary>
    protected sbyte The_Next_Value;
    protected sbyte The_Last_Value;
    protected UInt16 The_Address;
    protected String The_Name;
    protected String Error_Message_Generic;
    protected String Last_Error_Message_Value;
    protected Boolean Read_Only_Value;
    protected sbyte default_max;
    protected sbyte default_min;
    /// <summary>
    /// Active limit sources: Max_Min_Initialize points them at get_max/get_min in the None and
    /// Values modes and keeps the caller's delegates in Delegates mode.
    /// </summary>
    public Get_Limit_Delegate Max_Value;
    public Get_Limit_Delegate Min_Value;
    /// <summary>
    /// Which constructor form supplied the limits; Max_Min_Initialize reads it and Set_Min_Max
    /// rewrites it.
    /// </summary>
    protected Max_Min_Init_Enum max_min_init_status;

    public delegate sbyte Get_Limit_Delegate();

    protected enum Max_Min_Init_Enum : byte
    {
      None = 0,
      Values = 1,
      Delegates = 2,
    }

    /// <summary>
    /// Field-like events: inside this class the names refer to the delegate fields, which the raise
    /// methods copy and invoke.
    /// </summary>
    public virtual event Next_Changed_Delegate Next_Changed;
    public virtual event Operation_Delegate Operation;

    //---------------------------------------------------------
    // Constructors
    //---------------------------------------------------------
    public DatumBase_SByte(String Name1, Boolean Read_Only1)
    {
      The_Name = Name1;
      Read_Only_Value = Read_Only1;
      max_min_init_status = Max_Min_Init_Enum.None;
      // Uses Globals.Next_Address, so datums built this way follow one another in the stream.
      Initialize(Globals.Next_Address);
    }

    //---------------------------------------------------------
    public DatumBase_SByte(String Name1, ValueType Address1, Boolean Read_Only1)
    {
      The_Name = Name1;
      Read_Only_Value = Read_Only1;
      max_min_init_status = Max_Min_Init_Enum.None;
      // Address1 must be null or a boxed ushort; null means address 0 and no change to
      // Globals.Next_Address.
      Initialize(Address1);
    }

    //---------------------------------------------------------
    public DatumBase_SByte(String Name1, SByte min, SByte max, Boolean Read_Only1)
    {
      The_Name = Name1;
      Read_Only_Value = Read_Only1;
      default_max = max;
      default_min = min;
      // Values mode keeps these fields, because Max_Min_Initialize skips set_defaults_max_min for
      // it.
      max_min_init_status = Max_Min_Init_Enum.Values;
      Initialize(Globals.Next_Address);
    }

    //---------------------------------------------------------
    public DatumBase_SByte(String Name1, ValueType Address1, SByte min, SByte max, Boolean Read_Only1)
    {
      The_Name = Name1;
      Read_Only_Value = Read_Only1;
      default_max = max;
      default_min = min;
      max_min_init_status = Max_Min_Init_Enum.Values;
      Initialize(Address1);
    }

    //---------------------------------------------------------
    public DatumBase_SByte(String Name1, Get_Limit_Delegate min, Get_Limit_Delegate max, Boolean Read_Only1) {
      The_Name = Name1;
      Read_Only_Value = Read_Only1;
      this.Max_Value = max;
      this.Min_Value = min;
      // Delegates mode makes the given delegates the active limits, while set_defaults_max_min
      // still fills the default fields.
      max_min_init_status = Max_Min_Init_Enum.Delegates;
      Initialize(Globals.Next_Address);
    }

    //---------------------------------------------------------
    public DatumBase_SByte(String Name1, ValueType Address1, Get_Limit_Delegate min, Get_Limit_Delegate max, Boolean Read_Only1)
    {
      The_Name = Name1;
      Read_Only_Value = Read_Only1;
      this.Max_Value = max;
      this.Min_Value = min;
      max_min_init_status = Max_Min_Init_Enum.Delegates;
      Initialize(Address1);
    }

    //---------------------------------------------------------
    // Initialization 
    //---------------------------------------------------------
    protected void Initialize(ValueType Address1)
    {
      // Every constructor calls this after storing the limit mode; the abstract calls below run
      // before any derived constructor body, so overrides can rely only on field initializers.
      NextValid = LastValid = false;

      if (Address1 == null)
      {
        The_Address = 0;
      }
      else
        unchecked
        {
          // The inner cast unboxes and needs a boxed ushort. Inside unchecked the sum wraps
          // instead of throwing: Address1 = 10 gives Globals.Next_Address 11, and 65535 gives 0.
          The_Address = (ushort)((ushort)Address1);
          int Size = Data_Size;
          Globals.Next_Address = (ushort)((ushort)Address1 + Size);
        }

      // Limits are set before the range check; a failing check throws ApplicationException after
      // Globals.Next_Address has already moved.
      Last_Error_Message_Value = "";
      Max_Min_Initialize();

      if (!max_min_in_range_of())
        throw new System.ApplicationException();

      // The generic message is built only once the limits pass.
      generate_ErrorMessage_Generic();
    }

    //---------------------------------------------------------
    protected sbyte get_max()
    {
      // Default delegate target; it reads the field at each call, so later changes to
      // default_max/default_min show through.
      return default_max;
    }

    //---------------------------------------------------------
    protected sbyte get_min()
    {
      return default_min;
    }

    //---------------------------------------------------------
    protected virtual void Max_Min_Initialize() {
      // None fills derived defaults, then field-reading delegates; Values keeps and wraps the
      // constructor fields; Delegates keeps the caller's delegates but still fills defaults for
      // Default_Maximum and Default_Minimum.
      switch (max_min_init_status) {
        case Max_Min_Init_Enum.None:
          set_defaults_max_min();
          Max_Value = get_max;
          Min_Value = get_min;
          break;

        case Max_Min_Init_Enum.Values:
          Max_Value = get_max;
          Min_Value = get_min;
          break;

        case Max_Min_Init_Enum.Delegates:
          set_defaults_max_min();
          break;
      }
    }

    //---------------------------------------------------------
    protected virtual void raise_Next_Changed(Datum_Convert_Interface value0)
    {
      // Copy to a local so an unsubscribe between the test and the call cannot leave a null to
      // invoke.
      Next_Changed_Delegate evt = Next_Changed;
      if (evt != null)
        evt(value0);
    }

    //---------------------------------------------------------
    protected virtual void raise_Operation(Datum_Convert_Interface value0, Operation_Enum value1)
    {
      // Same local copy as raise_Next_Changed; Commit_finalize and Revert_finalize pass Committed
      // or Reverted here.
      Operation_Delegate evt = Operation;
      if (evt != null)
        evt(value0, value1);
    }

    //---------------------------------------------------------
    public virtual sbyte Default_Maximum
    {
      // Returns the field, not the active delegate, so after Set_Min_Max it can differ from the
      // limit in force.
      get
      {
        return default_max;
      }
    }

    //---------------------------------------------------------
    public virtual sbyte Default_Minimum
    {
      get
      {
        return default_min;
      }
    }

    //---------------------------------------------------------
    public virtual Boolean IsNextValid
    {
      get
      {
        return NextValid;
      }
    }

    //---------------------------------------------------------
    public virtual Boolean IsLastValid
    {
      get
      {
        return LastValid;
      }
    }

    //---------------------------------------------------------
    public virtual Byte Data_Size
    {
      get
      {
        // One byte per datum; Initialize adds this to the address to find the next free position.
        return 1;
      }
    }

    //---------------------------------------------------------
    public virtual UInt16 Address
    {
      get
      {
        return The_Address;
      }
    }

    //---------------------------------------------------------
    public virtual String Name
    {
      get
      {
        return The_Name;
      }
    }

    //---------------------------------------------------------
    public virtual Boolean DidChange
    {
      get
      {
        // Compares the slots only; the validity flags are not consulted.
        return The_Next_Value != The_Last_Value;
      }
    }

    //---------------------------------------------------------
    public virtual Boolean Read_Only
    {
      get
      {
        return Read_Only_Value;
      }

      set
      {
        // The value is only stored; nothing in this class reads it to block writes.
        Read_Only_Value = value;
      }
    }

    //---------------------------------------------------------
    public virtual void Commit_finalize(Boolean changed)
    {
      // Committed is raised only when the postpone step set the flag.
      if (changed)
        raise_Operation(this, Operation_Enum.Committed);
    }

    //---------------------------------------------------------
    public virtual void Revert_finalize(Boolean changed)
    {
      if (changed)
        raise_Operation(this, Operation_Enum.Reverted);
    }

    //---------------------------------------------------------
    public virtual unsafe void Commit()
    {
      // changed starts false and the derived postpone step sets it through the pointer, which is
      // valid only during that call.
      Boolean changed = false;
      Commit_postpone(&changed);
      Commit_finalize(changed);
    }

    //---------------------------------------------------------
    public virtual unsafe void Revert()
    {
      Boolean changed = false;
      Revert_postpone(&changed);
      Revert_finalize(changed);
    }

    //---------------------------------------------------------
    public virtual Boolean IsEqual(Datum_Convert_Interface Other)
    {
      // Always false here, so IsEqualTo is false unless a derived type overrides IsEqual.
      return false;
    }

    //---------------------------------------------------------
    public virtual Boolean IsEqualTo(Datum_Convert_Interface Other)
    {
      // Other must not be null, since GetType is called on it; an exact type match is required.
      if (this.GetType() != Other.GetType())
      {
        return false;
      }


      return this.IsEqual(Other);
    }

    //---------------------------------------------------------
    public virtual string Last_Error_Message
    {
        get
        {
            return Last_Error_Message_Value;
        }
    }

    //---------------------------------------------------------
    public virtual void Set_Min_Max(Get_Limit_Delegate Min_Val, Get_Limit_Delegate Max_Val) {

      // If both arguments are null, the status stays None, the existing delegates are kept and the
      // check is skipped; otherwise a null side keeps its current delegate.
      max_min_init_status = Max_Min_Init_Enum.None;

      if (Max_Val != null || Min_Val != null) {
        if (Max_Val != null)
          Max_Value = Max_Val;

        if (Min_Val != null)
          Min_Value = Min_Val;


        max_min_init_status = Max_Min_Init_Enum.Delegates;
        // The new delegates are already in place when an out-of-range result throws
        // ApplicationException.
        if (!max_min_in_range_of())
          throw new System.ApplicationException();


        generate_ErrorMessage_Generic();
      }
    }

    //---------------------------------------------------------
    public virtual void ToPacket(ref SV_Data_Message Message, byte message_offset)
    {
      // Overloads without a slot or offset default to Last_Value and offset 0.
      ToPacket(ref Message, message_offset, Datum_Value_Enum.Last_Value);
    }

    //---------------------------------------------------------
    public override String ToString()
    {
      return ToString(Datum_Value_Enum.Last_Value);
    }

    //---------------------------------------------------------
    public virtual String ToString(String format)
    {
      return ToString(Datum_Value_Enum.Last_Value, format);
    }

    //---------------------------------------------------------
    public virtual void FromBytes(Byte[] ByteArray)
    {
      FromBytes(ByteArray, 0);
    }

    //---------------------------------------------------------
    public virtual void ToBytes(Byte[] ByteArray, Datum_Value_Enum which)
    {
      ToBytes(ByteArray, 0, which);
    }

    //---------------------------------------------------------
    public virtual void ToBytes(Byte[] ByteArray)
    {
      // The cast selects the ushort Offset overload, since a bare 0 also converts to
      // Datum_Value_Enum.
      ToBytes(ByteArray, (ushort)0);
    }

    //---------------------------------------------------------
    public virtual void ToBytes(Byte[] ByteArray, ushort Offset)
    {
      ToBytes(ByteArray, Offset, Datum_Value_Enum.Last_Value);
    }


    //---------------------------------------------------------
    // The virtual methods below are the subset that need to be implemented for each type
    //---------------------------------------------------------
    public abstract unsafe void Commit_postpone(Boolean* changed);

    //---------------------------------------------------------
    public abstract unsafe void Revert_postpone(Boolean* changed);

    //---------------------------------------------------------
    public abstract Object Clone();

    //---------------------------------------------------------
    public abstract void FromPacket(ref SV_Data_Message Message, byte message_offset);

    //---------------------------------------------------------
    [return: MarshalAs(UnmanagedType.U1)]
    public abstract Boolean MatchesPacket(ref SV_Data_Message Message, byte message_offset);

    //---------------------------------------------------------
    public abstract void ToPacket(ref SV_Data_Message Message, byte message_offset, Datum_Value_Enum which);

    //---------------------------------------------------------
    public abstract String ToString(Datum_Value_Enum which);

    //---------------------------------------------------------
    public abstract String ToString(Datum_Value_Enum which, String format);


    //---------------------------------------------------------
    [return: MarshalAs(UnmanagedType.U1)]
    public abstract Boolean ConvertStringTo(String InputString, ref sbyte ConvertedInput, ref String Warning);

    //---------------------------------------------------------
    [return: MarshalAs(UnmanagedType.U1)]
    public abstract Boolean FromString(String InputString);

    //---------------------------------------------------------
    public abstract void FromBytes(Byte[] ByteArray, ushort Offset);

    //---------------------------------------------------------
    public abstract void ToBytes(Byte[] ByteArray, ushort Offset, Datum_Value_Enum which);

    //---------------------------------------------------------
    [return: MarshalAs(UnmanagedType.U1)]
    public abstract Boolean IsInRange(String InputString, ref String Error_Message);

    //---------------------------------------------------------
    [return: MarshalAs(UnmanagedType.U1)]
    public abstract Boolean IsInRange(sbyte val, ref String Error_Message);

    //---------------------------------------------------------
    [return: MarshalAs(UnmanagedType.U1)]
    public abstract Boolean IsInRange(sbyte val);

    //---------------------------------------------------------
    [return: MarshalAs(UnmanagedType.U1)]
    protected abstract Boolean max_min_in_range_of();

    //---------------------------------------------------------
    public abstract void set_defaults_max_min();

    //---------------------------------------------------------
    public abstract void generate_ErrorMessage_Generic();
  }
}
