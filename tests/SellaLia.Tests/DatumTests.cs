/*
 * Tests the datum types: how NVM_List.Allocate lays out formats 1 and 2, and how a datum parses
 * strings, checks its range and rounds fractional values. For each of fourteen families it also
 * checks that commit, revert and a little-endian byte round trip keep the typed value. Each family
 * row gives a first value, a second value and the bytes the first must encode to.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Threading;
using SellaLia;
using Xunit;

// Datums take their addresses from one shared cursor (Globals): tests building them must not run side by side.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

public class DatumTests
{
    /// <summary>
    /// Invariant culture makes values like "2.5" parse and print with a point, whatever the
    /// machine's locale.
    /// </summary>
    public DatumTests() { Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture; }

    /// <summary>
    /// Asserts that the name is present, then returns the datum at the index Find wrote back.
    /// </summary>
    static Datum_Convert_Interface Find(NVM_List nvm, string name)
    {
        ushort i = 0;
        Assert.True(nvm.Find(name, ref i), name);
        return nvm.NVM_Datum_Array[i];
    }

    [Theory]
    [InlineData(1, 125)]
    [InlineData(2, 126)]
    public void Allocate_lays_each_format_out_in_256_bytes(int format, int fields)
    {
        // Format 1 has 125 fields and format 2 has 126. Both place the format, serial number and
        // week/year at 128, 130 and 132, and the last field ends exactly at address 256.
        NVM_List nvm = NVM_List.Allocate((ushort)format);
        Datum_Convert_Interface last = nvm.NVM_Datum_Array[fields - 1];

        Assert.Equal(fields, nvm.NVM_Datum_Array.Length);
        Assert.Equal(fields, nvm.NVM_Data_Array_A_to_I.Count);
        Assert.Equal(format, nvm.Format_ID());
        Assert.Equal(format, ((NVM_List)nvm.Clone()).Format_ID());
        Assert.Equal(128, Find(nvm, "EEPROM Format").Address);
        Assert.Equal(130, Find(nvm, "Serial Number").Address);
        Assert.Equal(132, Find(nvm, "Mfg Week/Year").Address);
        Assert.Equal(256, last.Address + last.Data_Size);
    }

    [Fact]
    public void A_datum_takes_a_typed_string_and_rejects_a_value_out_of_its_range()
    {
        var limit = new UByte_Datum("Raise Spd Limit", 7, 20);

        Assert.True(limit.FromString("12"));
        Assert.True(limit.IsNextValid);
        Assert.Equal(12, limit.Next_Value);
        // "30" is a number, so FromString succeeds, but it lies outside 7..20 and IsNextValid
        // turns false; only unparsable text makes FromString return false.
        Assert.True(limit.FromString("30"));
        Assert.False(limit.IsNextValid);
        Assert.Equal("30 exceeds Max.  Range is 7 to 20", limit.Last_Error_Message);
        Assert.False(limit.FromString("abc"));
        Assert.Equal("\"abc\" is not a number.  Range is 7 to 20", limit.Last_Error_Message);
        var flag = new Bool_Byte_Datum("Bool");
        flag.Last_Value = true;
        Assert.True(flag.Last_Value && flag.IsLastValid);
    }

    [Fact]
    public void Fractional_values_limits_and_copies_keep_their_fractional_digits()
    {
        var height = new SWord_F_Datum("Ride Height", Fraction_Format_Enum.one_decimal, -10, 10);

        Assert.True(height.FromString("2.46"));
        // One decimal rounds 2.46 to 2.5, and the limits in the error text print with that digit
        // too (-10.0 to 10.0).
        Assert.Equal(2.5, height.Next_Value);
        Assert.Equal("2.5", ((Datum_Convert_Interface)height.Clone()).ToString(Datum_Value_Enum.Next_Value));
        height.FromString("10.5");
        Assert.Equal("10.5 exceeds Max.  Range is -10.0 to 10.0", height.Last_Error_Message);
        // The default maximum is the signed word maximum at one decimal: 32767 / 10 = 3276.7.
        Assert.Equal(3276.7, new SWord_F_Datum("Any", Fraction_Format_Enum.one_decimal).Default_Maximum);
    }

    /// <summary>
    /// The bytes are the little-endian hex of the stored integer, with fractional values scaled by
    /// ten. For example, UWord 4660 = 0x1234 gives "3412", and SWord_F -1.5 is stored as -15 =
    /// 0xFFF1, giving "F1FF". The characters of "-01A" become their ASCII codes 2D 30 31 41.
    /// </summary>
    public static IEnumerable<object[]> Families()
    {
        yield return new object[] { new UByte_Datum("UByte"), "200", "7", "C8" };
        yield return new object[] { new Bool_Byte_Datum("Bool"), "True", "False", "01" };
        yield return new object[] { new SByte_Datum("SByte"), "-2", "5", "FE" };
        yield return new object[] { new UWord_Datum("UWord"), "4660", "1", "3412" };
        yield return new object[] { new SWord_Datum("SWord"), "-2", "1", "FEFF" };
        yield return new object[] { new SDWord_Datum("SDWord", (ushort)0, -100, 100, false), "-2", "1", "FEFFFFFF" };
        yield return new object[] { new UDWord_Datum("UDWord"), "305419896", "1", "78563412" };
        yield return new object[] { new UByte_F_Datum("UByte_F", Fraction_Format_Enum.one_decimal), "2.5", "1.0", "19" };
        yield return new object[] { new SByte_F_Datum("SByte_F", Fraction_Format_Enum.one_decimal), "-0.5", "1.0", "FB" };
        yield return new object[] { new UWord_F_Datum("UWord_F", Fraction_Format_Enum.one_decimal), "100.1", "1.0", "E903" };
        yield return new object[] { new SWord_F_Datum("SWord_F", Fraction_Format_Enum.one_decimal), "-1.5", "1.0", "F1FF" };
        yield return new object[] { new UDWord_F_Datum("UDWord_F", Fraction_Format_Enum.one_decimal), "1.5", "1.0", "0F000000" };
        yield return new object[] { new Char_Array_Datum("Chars", 4), "-01A", "B", "2D303141" };
        yield return new object[] { new Hex_Datum("Hex", 2), "A1FF", "0000", "A1FF" };
    }

    [Theory]
    [MemberData(nameof(Families))]
    public void Every_family_commits_and_reverts(Datum_Convert_Interface datum, string first, string second, string bytes)
    {
        var operations = new List<Operation_Enum>();
        datum.Operation += (d, op) => operations.Add(op);

        Assert.True(datum.FromString(first));
        datum.Commit();
        // The second Commit, with nothing changed, raises no event, so the expected list holds one
        // Committed and then one Reverted.
        datum.Commit();
        Assert.Equal(first, datum.ToString());
        Assert.True(datum.FromString(second));
        Assert.True(datum.DidChange);
        datum.Revert();
        Assert.Equal(first, datum.ToString(Datum_Value_Enum.Next_Value));
        Assert.False(datum.DidChange);
        Assert.Equal(new[] { Operation_Enum.Committed, Operation_Enum.Reverted }, operations.ToArray());
    }

    [Theory]
    [MemberData(nameof(Families))]
    public void Every_family_round_trips_through_little_endian_bytes(Datum_Convert_Interface datum, string first, string second, string bytes)
    {
        // One spare byte ahead of the datum makes ToBytes and FromBytes work at a non-zero offset;
        // BitConverter.ToString from index 1 skips it.
        var image = new byte[datum.Data_Size + 1];
        datum.FromString(first);
        datum.ToBytes(image, (ushort)1, Datum_Value_Enum.Next_Value);
        Assert.Equal(bytes, BitConverter.ToString(image, 1).Replace("-", ""));

        // The second value is loaded first, so FromBytes must really overwrite it with the first.
        datum.FromString(second);
        datum.FromBytes(image, 1);
        Assert.Equal(first, datum.ToString(Datum_Value_Enum.Next_Value));
    }
}
