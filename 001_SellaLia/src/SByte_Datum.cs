using System;

namespace SellaLia {
    public partial class SByte_Datum : SByteDatumBase {
        public override Object Clone() {
            return CopyAsSByteDatum();
        }
    }
}
