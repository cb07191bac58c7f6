/*
 * Holds a fixed-length byte field with a pending copy (Next) and a committed copy (Last),
 * reserving its address range from Globals.Next_Address when constructed. Input from packets, byte
 * arrays or strings goes through Set_Next, which copies into Next and raises Next_Changed. Commit
 * copies Next into Last and Revert copies Last into Next, and each raises Operation only if
 * something differed. Output to packets and bytes defaults to the Last copy. Hex_Datum changes
 * only the string conversion.
 */
using System;
using System.Globalization;
using System.Text;

namespace SellaLia
{
    // Char_Array_Datum and Hex_Datum: NVM fields of a fixed number of raw bytes (NVM_List_v1/v2),
    // shown as characters ("Software Suffix") or as two hex digits a byte ("Vehicle VIN").
    public class Char_Array_Datum : Datum_Convert_Interface
    {
        /// <summary>
        /// Stays false until Set_Next first stores a value; LastValid takes over this flag on
        /// Commit.
        /// </summary>
        protected bool NextValid;
        protected bool LastValid;
        /// <summary>
        /// Both arrays keep the constructor's Size for the life of the object, so Data_Size never
        /// changes.
        /// </summary>
        protected byte[] The_Next_Value;
        protected byte[] The_Last_Value;
        protected ushort The_Address;
        protected string The_Name;
        protected string Last_Error_Message_Value = "";
        protected bool Read_Only_Value;

        public event Next_Changed_Delegate Next_Changed;
        public event Operation_Delegate Operation;

        public Char_Array_Datum(string Name1, int Size)
        {
            The_Name = Name1;
            The_Next_Value = new byte[Size];
            The_Last_Value = new byte[Size];
            // Claims the current global address and advances it by Size: with the global at 0x10,
            // fields of 4 and 17 bytes get 0x10 and 0x14 and leave it at 0x25.
            The_Address = Globals.Next_Address;
            Globals.Next_Address = (ushort)(The_Address + Size);
        }

        public virtual byte Data_Size { get { return (byte)The_Next_Value.Length; } }
        public virtual ushort Address { get { return The_Address; } }
        public virtual string Name { get { return The_Name; } }
        /// <summary>
        /// Compares contents only; unlike Commit_postpone, it ignores the validity flags.
        /// </summary>
        public virtual bool DidChange { get { return !IsEqual(The_Next_Value, The_Last_Value); } }
        public virtual bool Read_Only { get { return Read_Only_Value; } set { Read_Only_Value = value; } }
        public virtual bool IsNextValid { get { return NextValid; } }
        public virtual bool IsLastValid { get { return LastValid; } }
        public virtual string Last_Error_Message { get { return Last_Error_Message_Value; } }

        /// <summary>
        /// Loops over the length of a, so b must be at least as long; the callers here pass arrays
        /// of Data_Size bytes.
        /// </summary>
        protected static bool IsEqual(byte[] a, byte[] b)
        {
            for (int i = 0; i < a.Length; i++)
                if (a[i] != b[i]) return false;
            return true;
        }

        protected virtual void Set_Next(byte[] value)
        {
            // Skips the copy and the event when the content is unchanged and already valid; the
            // first call always goes through because NextValid starts false.
            if (IsEqual(The_Next_Value, value) && NextValid) return;
            // The input must hold at least Data_Size bytes, and any bytes past that are ignored.
            Array.Copy(value, The_Next_Value, The_Next_Value.Length);
            NextValid = true;
            if (Next_Changed != null) Next_Changed(this);
        }

        /// <summary>
        /// Returns the live array rather than a copy, so whatever the caller writes into it changes
        /// the datum. Any other enum value throws.
        /// </summary>
        protected byte[] Value(Datum_Value_Enum which)
        {
            switch (which)
            {
                case Datum_Value_Enum.Last_Value: return The_Last_Value;
                case Datum_Value_Enum.Next_Value: return The_Next_Value;
            }
            throw new ApplicationException("Invalid Enum value in ToString()");
        }

        /// <summary>
        /// Cloning the arrays keeps the copy's storage separate, and clearing both events stops the
        /// copy from notifying the original's subscribers. The address is kept as is, because no
        /// constructor runs and no new range is reserved.
        /// </summary>
        public virtual object Clone()
        {
            Char_Array_Datum copy = (Char_Array_Datum)MemberwiseClone();
            copy.The_Next_Value = (byte[])The_Next_Value.Clone();
            copy.The_Last_Value = (byte[])The_Last_Value.Clone();
            copy.Next_Changed = null;
            copy.Operation = null;
            return copy;
        }

        public virtual bool IsEqualTo(Datum_Convert_Interface Other)
        {
            // The exact type must match, so a Hex_Datum never equals a Char_Array_Datum that holds
            // the same bytes.
            if (GetType() != Other.GetType()) return false;
            Char_Array_Datum other = (Char_Array_Datum)Other;
            return Address == other.Address && IsEqual(The_Next_Value, other.The_Next_Value) && IsEqual(The_Last_Value, other.The_Last_Value);
        }

        // Packets and bytes: Data_Size bytes as they are.
        public virtual void FromPacket(ref SV_Data_Message Message, byte message_offset)
        {
            // The bytes that Message.ArrFromPacket returns for this offset and size become Next
            // and raise Next_Changed if they differ.
            Set_Next(Message.ArrFromPacket(message_offset, Data_Size));
        }

        public virtual bool MatchesPacket(ref SV_Data_Message Message, byte message_offset)
        {
            // Compares the packet against the pending Next copy, not the committed one.
            return IsEqual(Message.ArrFromPacket(message_offset, Data_Size), The_Next_Value);
        }

        public virtual void ToPacket(ref SV_Data_Message Message, byte message_offset)
        {
            // Without a selector, the committed Last copy is the one sent.
            ToPacket(ref Message, message_offset, Datum_Value_Enum.Last_Value);
        }

        public virtual void ToPacket(ref SV_Data_Message Message, byte message_offset, Datum_Value_Enum which)
        {
            byte[] value = Value(which);
            // Writes each byte at message_offset + i; the (byte) cast wraps any position past 255.
            for (int i = 0; i < value.Length; i++)
                Message.ToPacket<byte>(value[i], (byte)(message_offset + i));
        }

        public virtual void FromBytes(byte[] ByteArray, ushort Offset)
        {
            byte[] value = new byte[Data_Size];
            // Array.Copy throws ArgumentException when fewer than Data_Size bytes remain after
            // Offset.
            Array.Copy(ByteArray, Offset, value, 0, value.Length);
            Set_Next(value);
        }

        public virtual void FromBytes(byte[] ByteArray) { FromBytes(ByteArray, (ushort)0); }
        /// <summary>
        /// CopyTo writes the whole field at Offset and throws if it does not fit in the target.
        /// </summary>
        public virtual void ToBytes(byte[] ByteArray, ushort Offset, Datum_Value_Enum which) { Value(which).CopyTo(ByteArray, Offset); }
        public virtual void ToBytes(byte[] ByteArray, ushort Offset) { ToBytes(ByteArray, Offset, Datum_Value_Enum.Last_Value); }
        public virtual void ToBytes(byte[] ByteArray, Datum_Value_Enum which) { ToBytes(ByteArray, (ushort)0, which); }
        public virtual void ToBytes(byte[] ByteArray) { ToBytes(ByteArray, (ushort)0); }

        // Strings: one character a byte, the trailing zeros left out.
        public virtual string ToString(Datum_Value_Enum which)
        {
            StringBuilder sb = new StringBuilder();
            // Each byte becomes the character with that code. Only trailing NULs are trimmed, so a
            // 4-byte field 41 42 00 00 reads "AB", while zeros in the middle stay.
            foreach (byte b in Value(which)) sb.Append((char)b);
            return sb.ToString().TrimEnd('\0');
        }

        public virtual bool ConvertStringTo(string InputString, ref byte[] ConvertedInput, ref string Warning)
        {
            // Shorter input is zero-padded: "AB" in a 4-byte field gives 41 42 00 00. The (byte)
            // cast keeps only the low eight bits of each UTF-16 code unit.
            if (InputString.Length > Data_Size)
            {
                Warning = String.Format("\"{0}\" is longer than {1} characters", InputString, Data_Size);
                return false;
            }
            ConvertedInput = new byte[Data_Size];
            for (int i = 0; i < InputString.Length; i++) ConvertedInput[i] = (byte)InputString[i];
            return true;
        }

        public override string ToString() { return ToString(Datum_Value_Enum.Last_Value); }
        public virtual string ToString(string format) { return ToString(Datum_Value_Enum.Last_Value); }
        public virtual string ToString(Datum_Value_Enum which, string format) { return ToString(which); }

        public virtual bool FromString(string InputString)
        {
            byte[] value = null;
            // On failure Next is left unchanged and the reason stays in Last_Error_Message; on
            // success the message is cleared.
            if (!ConvertStringTo(InputString, ref value, ref Last_Error_Message_Value)) return false;
            Last_Error_Message_Value = "";
            Set_Next(value);
            return true;
        }

        public virtual bool IsInRange(string InputString, ref string Error_Message)
        {
            byte[] value = null;
            // Runs the same conversion as FromString but stores nothing.
            if (!ConvertStringTo(InputString, ref value, ref Error_Message)) return false;
            Error_Message = "";
            return true;
        }

        // Commit (Next to Last) and Revert (Last to Next)
        public virtual unsafe void Commit_postpone(bool* changed)
        {
            *changed = !IsEqual(The_Last_Value, The_Next_Value) || LastValid != NextValid;
            // The flag also counts a validity change. The arrays are copied whether or not they
            // differ.
            Array.Copy(The_Next_Value, The_Last_Value, The_Last_Value.Length);
            LastValid = NextValid;
        }

        /// <summary>
        /// Postpone and finalize are split so a caller can update the values first and raise events
        /// afterwards, as Commit and Revert do.
        /// </summary>
        public virtual unsafe void Revert_postpone(bool* changed)
        {
            *changed = !IsEqual(The_Last_Value, The_Next_Value) || LastValid != NextValid;
            Array.Copy(The_Last_Value, The_Next_Value, The_Next_Value.Length);
            NextValid = LastValid;
        }

        public virtual void Commit_finalize(bool changed)
        {
            // Operation fires only when the preceding postpone step reported a change.
            if (changed && Operation != null) Operation(this, Operation_Enum.Committed);
        }

        public virtual void Revert_finalize(bool changed)
        {
            if (changed && Operation != null) Operation(this, Operation_Enum.Reverted);
        }

        public virtual unsafe void Commit()
        {
            bool changed = false;
            Commit_postpone(&changed);
            Commit_finalize(changed);
        }

        public virtual unsafe void Revert()
        {
            bool changed = false;
            Revert_postpone(&changed);
            Revert_finalize(changed);
        }
    }

    /// <summary>
    /// Only the string form differs from Char_Array_Datum; packet, byte, commit and revert handling
    /// are inherited.
    /// </summary>
    public class Hex_Datum : Char_Array_Datum
    {
        public Hex_Datum(string Name1, int Size) : base(Name1, Size) { }

        // Strings: two hex digits a byte, e.g. "00A1FF..."
        public override string ToString(Datum_Value_Enum which)
        {
            StringBuilder sb = new StringBuilder();
            // "X2" gives two upper-case digits a byte, so { 0x00, 0xA1 } becomes "00A1".
            foreach (byte b in Value(which)) sb.Append(b.ToString("X2"));
            return sb.ToString();
        }

        public override bool ConvertStringTo(string InputString, ref byte[] ConvertedInput, ref string Warning)
        {
            byte[] value = new byte[Data_Size];
            // The text needs exactly two characters per byte. AllowHexSpecifier accepts either
            // case, so "0a1F" parses to 0x0A 0x1F, and the loop stops at the first pair that
            // fails.
            bool ok = InputString.Length == 2 * value.Length;
            for (int i = 0; ok && i < value.Length; i++)
                ok = byte.TryParse(InputString.Substring(2 * i, 2), NumberStyles.AllowHexSpecifier, null, out value[i]);
            if (!ok)
            {
                Warning = String.Format("\"{0}\" is not {1} hex digits", InputString, 2 * value.Length);
                return false;
            }
            ConvertedInput = value;
            return true;
        }
    }
}
