''' <summary>
''' Shared helpers for moving 16-bit values between words and byte arrays. Start indexes are Byte,
''' so only positions 0 to 255 can be addressed.
''' </summary>
Public Class Endian_Conversions
    ' store the bytes of a uword into the array
    Public Shared Sub Swap_Endian(ByVal Source As UInt16, ByRef Dest_Byte_Array() As Byte, ByVal Dest_Start_index As Byte)
        ' Low byte goes first, so &H1234 is stored as &H34 then &H12.
        Dest_Byte_Array(Dest_Start_index) = CByte(Source And &HFF)

        ' shift is faster than /256.  We only need two bytes so order of operations preserves the data
        Dest_Byte_Array(Dest_Start_index + 1) = CByte(Source >> 8)
    End Sub

    ' store the bytes of a sword into the array
    Public Shared Sub Swap_Endian(ByVal Source As Int16, ByRef Dest_Byte_Array() As Byte, ByVal Dest_Start_index As Byte)
        ' BitConverter uses the host's byte order, which matches the UInt16 overload only on
        ' little-endian machines.
        Array.Copy(BitConverter.GetBytes(Source), 0, Dest_Byte_Array, Dest_Start_index, 2)
    End Sub

    ' reverse the order of the bytes for a uword
    Public Shared Function Swap_Endian(ByVal Source_Byte_Array() As Byte, ByVal Source_Start_index As Byte) As UInt16
        ' Reads in the host's byte order; the two bytes are not reversed here.
        Return BitConverter.ToUInt16(Source_Byte_Array, Source_Start_index)
    End Function

    ' reverse the order of the bytes for a sword
    Public Shared Function Swap_Endian_signed(ByVal Source_Byte_Array() As Byte, ByVal Source_Start_index As Byte) As Int16
        Return BitConverter.ToInt16(Source_Byte_Array, Source_Start_index)
    End Function

    ' reverse the order of the bytes from two locations in source_byte_array and put them into two consecutive locations in dest_byte_array
    Public Shared Sub Swap_Endian_to_array(ByVal Source_Byte_Array() As Byte, ByVal Source_Start_index As Byte, ByRef Dest_Byte_Array() As Byte, ByVal Dest_Start_index As Byte)

        ' Source and destination must not be the same array at the same index, or the second byte
        ' reads an already overwritten value.
        Dest_Byte_Array(Dest_Start_index) = Source_Byte_Array(Source_Start_index + 1)
        Dest_Byte_Array(Dest_Start_index + 1) = Source_Byte_Array(Source_Start_index)
    End Sub

    ' reverses the order of the bytes in the sourcearray, and stores it into the dest_byte_array.  Unlike the baseconvert function, the 5 byte has a high byte first
    Public Shared Sub Swap_Endian_to_array(ByVal Source_Byte_Array() As Byte, ByVal Source_Start_index As Byte, ByRef Dest_Byte_Array() As Byte, ByVal Dest_Start_index As Byte, ByVal Byte_Count As Byte)
        ' Bytes are swapped in pairs, e.g. 12 34 56 78 becomes 34 12 78 56. An odd Byte_Count
        ' still handles a whole last pair, so 5 touches 6 bytes. Zero copies nothing.
        For i As Int16 = 0 To Byte_Count - 1 Step 2
            Dest_Byte_Array(Dest_Start_index + i) = Source_Byte_Array(Source_Start_index + i + 1)
            Dest_Byte_Array(Dest_Start_index + i + 1) = Source_Byte_Array(Source_Start_index + i)
        Next
    End Sub

    Public Shared Sub Swap_Endian_to_array(ByVal Source_Byte_Array() As Byte, ByVal Source_Start_index As Byte, ByRef Dest_UWord_Array() As UInt16, ByVal Dest_Start_index As Byte, ByVal Byte_Count As Byte)
        ' Writes one word per two bytes, so 6 bytes fill three words from Dest_Start_index on. The
        ' index is ByVal, so the caller's value is unchanged.
        For i As Int16 = 0 To Byte_Count - 1 Step 2
            Dest_UWord_Array(Dest_Start_index) = BitConverter.ToUInt16(Source_Byte_Array, Source_Start_index + i)
            Dest_Start_index += 1
        Next
    End Sub
    Public Shared Sub Swap_Endian_to_array(ByVal Source_Byte_Array() As Byte, ByVal Source_Start_index As Byte, ByRef Dest_SWord_Array() As Int16, ByVal Dest_Start_index As Byte, ByVal Byte_Count As Byte)
        For i As Int16 = 0 To Byte_Count - 1 Step 2
            Dest_SWord_Array(Dest_Start_index) = BitConverter.ToInt16(Source_Byte_Array, (Source_Start_index + i))
            Dest_Start_index += 1
        Next
    End Sub



    ' reverses the order of the bytes
    Public Shared Function Swap_Endian_Word(ByVal Src_word As UInt16) As Byte()
        Dim Local_Array(1) As Byte

        ' High byte goes first, the opposite of Swap_Endian: &H1234 gives {&H12, &H34}.
        Local_Array(1) = CByte(Src_word And &HFF)

        ' shift is faster than /256.  We only need two bytes so order of operations preserves the data
        Local_Array(0) = CByte(Src_word >> 8)

        Return Local_Array
    End Function
End Class
