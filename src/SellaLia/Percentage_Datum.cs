/*
 * A byte-valued datum whose name-only constructor fixes the limits at 0 to 100 and makes it
 * writable. Its limit check rejects stored defaults above 100 or a maximum below the minimum.
 */
using System;
using System.Runtime.InteropServices;

namespace SellaLia
{
    public partial class Percentage_Datum : ByteDatumBase
    {
        //-------------------------------------------------------------------
        public Percentage_Datum(string Name1)
            : base(Name1, (byte)0, (byte)100, false)
        {
        }

        public Percentage_Datum(string Name1, ValueType Address1, byte min, byte max, bool Read_Only1)
            : base(Name1, Address1, min, max, Read_Only1)
        {
        }

        public Percentage_Datum(string Name1, ValueType Address1, Get_Limit_Delegate min, Get_Limit_Delegate max, bool Read_Only1)
            : base(Name1, Address1, min, max, Read_Only1)
        {
        }

        //-------------------------------------------------------------------
        public override Object Clone()
        {
            return CloneAsPercentageDatum();
        }


        //---------------------------------------------------------
        [return: MarshalAs(UnmanagedType.U1)]
        protected override Boolean max_min_in_range_of()
        {
            // When no limits have been set up yet, there is nothing to check, so the check passes.
            if (max_min_init_status == Max_Min_Init_Enum.None)
                return true;

            // Example: defaults of 10 and 90 pass, 10 and 150 fail, and 60 and 40 fail because the
            // maximum is below the minimum.
            if (default_max <= 100 && default_min <= 100 && default_max >= default_min)
                return true;

            return false;
        }
    }
}
