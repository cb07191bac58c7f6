
/*
 * Defines the layout of a 256-byte nonvolatile memory map for format 1 as an ordered array of
 * typed, named entries, built once in the public constructor. That constructor gets a shared
 * format entry from NVM_List.EEPROM_Format and creates every other entry in layout order. It then
 * hands the array to the base list, builds an address-to-index lookup from it, and stamps the
 * format entry with 1. The same format entry object sits both in the array and in
 * The_Format_Datum, and the identity block's serial number address is derived from it. Clone
 * copies every entry and goes through the protected constructor, so none of this class's layout
 * steps or the format commit run again.
 */
namespace SellaLia
{
    // Copycat of NVM_List - but never changing for the older valves
    public class NVM_List_v1 : NVM_List
    {
        /// <summary>
        /// Array position is layout order, so inserting, removing or reordering an entry shifts the
        /// index of every later entry and also changes what Field_Count has to report.
        /// </summary>
        public NVM_List_v1()
        {

            // This must come before the array initializer, which places this same object in the
            // array and reads its Data_Size and Address to place the serial number.
            The_Format_Datum = NVM_List.EEPROM_Format();

            // Only two entries get an address here: the first gets address 0, and the serial
            // number gets the first address past the format entry. For example, a format entry at
            // address A with a Data_Size of 2 gives the serial number the address A + 2. The
            // groups hold 10, 13, 12, 4, 8, 16, 3, 13, 16, 19 and 11 entries, 125 in all.
            Datum_Convert_Interface[] Format_array = {
                new UWord_Datum("Test Minutes", (ushort)0),
                new UWord_Datum("Test_Mode"),
                new UWord_Datum("Test U16"),
                new SWord_Datum("Test S16"),
                new UWord_F_Datum("Test U16 0.0", Fraction_Format_Enum.one_decimal),
                new SWord_F_Datum("Test S16 0.0", Fraction_Format_Enum.one_decimal),
                new UByte_Datum("Test U8"),
                new SByte_Datum("Test S8"),
                new UByte_F_Datum("Test U8 0.0", Fraction_Format_Enum.one_decimal),
                new SByte_F_Datum("Test S8 0.0", Fraction_Format_Enum.one_decimal),

                // Operational
                new SWord_F_Datum("Ride Height", Fraction_Format_Enum.one_decimal, -10, 10),
                new SWord_F_Datum("Low Height", Fraction_Format_Enum.one_decimal, -60, 0),
                new SWord_F_Datum("Raise Height", Fraction_Format_Enum.one_decimal, 0, 60),
                new SWord_F_Datum("User Height", Fraction_Format_Enum.one_decimal, -60, 60),
                new SWord_F_Datum("Hold Height", Fraction_Format_Enum.one_decimal, -60, 60),
                new SWord_F_Datum("High Height Limit", Fraction_Format_Enum.one_decimal, 0, 60),
                new SWord_F_Datum("Low Height Limit", Fraction_Format_Enum.one_decimal, -60, 0),
                new UByte_Datum("Angle Direction"),
                new UByte_Datum("Angle Spare"),
                new Percentage_Datum("Mtr Pwr Moves"),
                new Percentage_Datum("Mtr Pwr Hold"),
                new Percentage_Datum("Mtr Pwr Center"),
                new Percentage_Datum("Mtr Pwr Find"),

                // Set by autocenter and autocalibration  - will delink from angle direction
                new SByte_Datum("Mtr Pos Fill Fast"),
                new SByte_Datum("Mtr Pos Fill Adj"),
                new SByte_Datum("Mtr Pos Fill Edge"),
                new SByte_Datum("Mtr Pos Fill Spare"),
                new SByte_Datum("Mtr Pos Exh Fast"),
                new SByte_Datum("Mtr Pos Exh Adj"),
                new SByte_Datum("Mtr Pos Exh Edge"),
                new SByte_Datum("Mtr Pos Backoff"),
                new UByte_Datum("Mtr Rate Fill"),
                new UByte_Datum("Mtr Rate Exh"),
                new UByte_Datum("Mtr Rate Return"),
                new UByte_Datum("Mtr Rate Fast Ret"),

                // Set by autocalibration
                new UWord_Datum("Angle Center"),
                new UWord_Datum("Angle Scaling"),
                new UWord_Datum("Mtr Pos Base Center"),
                new UWord_Datum("Mtr Pos Scale"),

                // Set by DL for linecheck
                new UByte_Datum("Slow Pkt Qty"),
                new UByte_Datum("HI Dev Pkt Qty"),
                new UByte_Datum("Fast Pkt Qty"),
                new UByte_Datum("Long Pkt Qty"),
                new UByte_F_Datum("Adjust Dev Angle", Fraction_Format_Enum.one_decimal),
                new UByte_F_Datum("HI Dev Angle", Fraction_Format_Enum.one_decimal),
                new UByte_F_Datum("Std Dev Angle", Fraction_Format_Enum.one_decimal),
                new UByte_F_Datum("Long Dev Angle", Fraction_Format_Enum.one_decimal),

                // Set by DL for linecheck
                new UByte_Datum("Raise Vel Lmt"),
                new UByte_Datum("Raise P Coef"),
                new UByte_Datum("Raise I Coef"),
                new UByte_Datum("Raise D Coef"),
                new UByte_Datum("Raise Decel Coef"),
                new UByte_Datum("Raise Accel Coef"),
                new UByte_Datum("Raise Adj Coef A"),
                new UByte_Datum("Raise Adj Coef B"),
                new UByte_Datum("Exhaust Vel Lmt"),
                new UByte_Datum("Exhaust P Coef"),
                new UByte_Datum("Exhaust I Coef"),
                new UByte_Datum("Exhaust D Coef"),
                new UByte_Datum("Exhaust Decel Coef"),
                new UByte_Datum("Exhaust Accel Coef"),
                new UByte_Datum("Exhaust Adj Coef A"),
                new UByte_Datum("Exhaust Adj Coef B"),

                // Set by autocentering and autocalibration
                new UWord_Datum("Mtr Pos Current Center"),
                new UWord_Datum("Mtr Current Exh Edge"),
                new UWord_Datum("Mtr Current Fill Edge"),

                // Misc
                new UWord_Datum("Op Param 3"),
                new UWord_Datum("Op Param 4"),
                new UWord_Datum("Op Param 5"),
                new UWord_Datum("Op Param 6"),
                new UWord_Datum("Op Param 7"),
                new UWord_Datum("Op Param 8"),
                new UWord_Datum("Op Param 9"),
                new UWord_Datum("Op Param 10"),
                new UWord_Datum("Op Param 11"),
                new UWord_Datum("Op Param 12"),
                new UWord_Datum("Op Param 13"),
                new UWord_Datum("Op Param 14"),
                new UWord_Datum("Op Param 15"),

                new UByte_Datum("DL Configuration"),
                new UByte_Datum("DL Device 1 Info"),
                new UByte_Datum("DL Device 2 Info"),
                new UByte_Datum("DL Device 3 Info"),
                new UByte_Datum("DL Device 4 Info"),
                new UByte_Datum("DL Device 5 Info"),
                new UByte_Datum("DL Device 6 Info"),
                new UByte_Datum("DL Device 7 Info"),
                new UByte_Datum("DL Device 8 Info"),
                new UByte_Datum("DL Device 9 Info"),
                new UByte_Datum("DL Device 10 Info"),
                new UByte_Datum("DL Device 11 Info"),
                new UByte_Datum("DL Device 12 Info"),
                new UByte_Datum("DL Device 13 Info"),
                new UByte_Datum("DL Device 14 Info"),
                new UByte_Datum("DL Device 15 Info"),

                // Identity entries
                The_Format_Datum,
                new UWord_Datum("Serial Number", (ushort)(The_Format_Datum.Data_Size + The_Format_Datum.Address)),
                new UWord_Datum("Mfg Week/Year"),
                new UWord_Datum("Board Lot"),
                new UWord_Datum("Board PN"),
                new UWord_Datum("Software PN"),
                new Char_Array_Datum("Software Suffix", 4),
                new UWord_Datum("Valve Part No"),
                new Char_Array_Datum("Valve Suffix", 4),
                new UWord_Datum("Spare ID"),
                new UByte_F_Datum("Lever Length", Fraction_Format_Enum.one_decimal),
                new UByte_Datum("Lever Orientation"),
                new UWord_Datum("Lever PN"),
                new UWord_Datum("Valve Options"),
                new UWord_Datum("Spare Options"),
                new Hex_Datum("Susp Config 1", 16),
                new Hex_Datum("Susp Config 2", 16),
                new Hex_Datum("Vehicle VIN", 16),
                new Hex_Datum("Fault Code Counts", 16),

                // Operational Counters
                new UDWord_Datum("Qty Adjust Moves"),
                new UDWord_Datum("Qty Braking Inhibit"),
                new UWord_Datum("Qty Ht changes for Dump"),
                new UWord_Datum("Qty Ht changes for High"),
                new UWord_Datum("Qty Pwr Cycles w/Changes"),
                new UWord_Datum("Qty Pwr Cycles"),
                new UWord_F_Datum("Idle Hours", Fraction_Format_Enum.one_decimal),
                new UWord_Datum("Power on cycles > 6 min"),
                new UDWord_Datum("Motor Moves"),
                new UDWord_Datum("Time Moving"),
                new UDWord_F_Datum("Total Time Hours", Fraction_Format_Enum.one_decimal)
            };

            // The list's entries become this array, and the lookup built next reads the same
            // array, so both describe one layout.
            NVM_Datum_Array = Format_array;
            // This maps each entry's address to its index in Format_array, so it has to follow the
            // final array; an entry swapped in later would not be in the lookup unless it is
            // rebuilt.
            Build_Data_Array_Address_to_Index_Dictionary(Format_array);
            // The format entry gets 1 as its next value, the same number SupportedFormat returns,
            // and is then committed; because the array holds this same object, the list's format
            // entry reads the same.
            The_Format_Datum.Next_Value = 1;
            The_Format_Datum.Commit();
        }

        /// <summary>
        /// The constructor takes an already filled array and runs none of the public constructor's
        /// steps, so cloned entries keep their copied values; Clone sets The_Format_Datum
        /// afterward.
        /// </summary>
        protected NVM_List_v1(Datum_Convert_Interface[] _NVM_Datum_Array) : base(_NVM_Datum_Array)
        {
        }


        /// <summary>
        /// The fixed size of the map in bytes is static so it can be read without an instance; it
        /// is a constant and is not summed from the entries.
        /// </summary>
        static public ushort Length_Bytes
        {
            get { return (256); }
        }

        /// <summary>
        /// This constant equals the 125 entries the public constructor creates; it is not counted
        /// from the array, so it must be edited by hand when the layout changes.
        /// </summary>
        static public ushort Field_Count
        {
            get { return (125); }
        }

        /// <summary>
        /// The format number reported here matches the value committed to the format entry in the
        /// public constructor.
        /// </summary>
        public override ushort SupportedFormat
        {
            // We don't need a new format because there's no change from format 1
            get { return (1); }
        }

        // Safer Deep Clone method
        public override object Clone()
        {
            // GetUpperBound(0) + 1 is the length of the one-dimensional array, so the copy gets
            // 125 slots for this layout.
            Datum_Convert_Interface[] Clone_Array = new Datum_Convert_Interface[this.NVM_Datum_Array.GetUpperBound(0) + 1];

            // Each slot gets the result of that entry's own Clone, so the copy shares no entry
            // objects with the original; i runs from 0 through 124 here.
            for (ushort i = 0; i <= this.NVM_Datum_Array.GetUpperBound(0); ++i)
                Clone_Array[i] = (Datum_Convert_Interface)this.NVM_Datum_Array[i].Clone();

            // The protected constructor is used so the copied values are kept instead of a fresh
            // layout being built and the format entry committed again.
            NVM_List_v1 clone = new NVM_List_v1(Clone_Array);
            // The format field is filled from its own clone after construction, because this
            // class's protected constructor leaves it unset.
            clone.The_Format_Datum = (UWord_Datum)this.The_Format_Datum.Clone();
            // The copy is returned as object to fit the override, so callers cast it back to use
            // NVM_List_v2-style members.
            return clone;

        }

    }
}
