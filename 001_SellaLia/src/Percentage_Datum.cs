using System;
using System.Runtime.InteropServices;

namespace SellaLia
{
    public partial class Percentage_Datum : ByteDatumBase
    {
        //-------------------------------------------------------------------
        public override Object Clone()
        {
            return CloneAsPercentageDatum();
        }


        //---------------------------------------------------------
        [return: MarshalAs(UnmanagedType.U1)]
        protected override Boolean max_min_in_range_of()
        {
            if (max_min_init_status == Max_Min_Init_Enum.None)
                return true;

            if (default_max <= 100 && default_min <= 100 && default_max >= default_min)
                return true;

            return false;
        }
    }
}
