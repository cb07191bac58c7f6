using System;

namespace SellaLia
{
    public partial class UDWord_F_Datum : FractionalDatumBase
    {
        public override Object Clone()
        {
            return CopyAsUDWordDatum();
        }
    }
}
