/*
 * Contract for a single datum that holds a last and a next value, converts them to and from
 * strings, byte arrays and SV_Data_Message packets at a given offset, and moves between them with
 * commit and revert. Boolean members are marshalled as one-byte values (UnmanagedType.U1), so the
 * contract keeps a one-byte bool layout across interop. The postpone variants take a changed flag
 * by pointer, while the finalize variants take it by value.
 */
using System;
using System.Runtime.InteropServices;

namespace SellaLia
{
    /// <summary>
    /// Extends ICloneable, so every implementer must also provide Clone.
    /// </summary>
    public interface Datum_Convert_Interface: ICloneable
    {
        [return: MarshalAs(UnmanagedType.U1)]
        bool IsEqualTo(Datum_Convert_Interface Other);
        byte Data_Size { get; }
        ushort Address { get; }
        string Name { get; }
        event Next_Changed_Delegate Next_Changed;
        bool DidChange { [return: MarshalAs(UnmanagedType.U1)] get; }
        bool Read_Only { [return: MarshalAs(UnmanagedType.U1)] get; [param: MarshalAs(UnmanagedType.U1)] set; }
        void FromPacket(ref SV_Data_Message Message, byte message_offset);
        [return: MarshalAs(UnmanagedType.U1)]
        bool MatchesPacket(ref SV_Data_Message Message, byte message_offset);
        void ToPacket(ref SV_Data_Message Message, byte message_offset);
        /// <summary>
        /// Overload that chooses which of the two values, last or next, is written into the packet.
        /// </summary>
        void ToPacket(ref SV_Data_Message Message, byte message_offset, Datum_Value_Enum which);
        string ToString(Datum_Value_Enum which);
        string ToString(Datum_Value_Enum which, string format);

        string ToString();
        string ToString(string format);
        event Operation_Delegate Operation;
        [return: MarshalAs(UnmanagedType.U1)]
        bool FromString(string InputString);
        void FromBytes(byte[] ByteArray, UInt16 Offset);
        void FromBytes(byte[] ByteArray);
        void Commit();
        void Revert();
        /// <summary>
        /// Takes a raw bool pointer, so the caller needs an unsafe context and must keep the flag
        /// on the stack or pinned.
        /// </summary>
        unsafe void Commit_postpone(bool* changed);
        unsafe void Revert_postpone(bool* changed);
        /// <summary>
        /// Takes the changed flag by value, marshalled as a single byte.
        /// </summary>
        void Commit_finalize([MarshalAs(UnmanagedType.U1)] bool changed);
        void Revert_finalize([MarshalAs(UnmanagedType.U1)] bool changed);

        void ToBytes(Byte[] ByteArray, UInt16 Offset);
        void ToBytes(Byte[] ByteArray, Datum_Value_Enum which);
        void ToBytes(Byte[] ByteArray);
        void ToBytes(Byte[] ByteArray, UInt16 Offset, Datum_Value_Enum which);
        bool IsNextValid { [return: MarshalAs(UnmanagedType.U1)] get; }
        bool IsLastValid { [return: MarshalAs(UnmanagedType.U1)] get; }
        /// <summary>
        /// Error_Message is passed by ref, so an implementation can write a reason back to the
        /// caller.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        bool IsInRange(string InputString, ref string Error_Message);
        string Last_Error_Message { get; }
    }
}
