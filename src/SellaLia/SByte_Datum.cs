/*
 * A concrete signed-byte datum whose constructors all pass their arguments to SByteDatumBase. The
 * name-only form is writable and sets no limits or address. Clone returns a copy built by
 * CopyAsSByteDatum.
 */
using System;

namespace SellaLia {
    public partial class SByte_Datum : SByteDatumBase {
        public SByte_Datum(String Name1)
            : base(Name1, false) {
        }

        public SByte_Datum(String Name1, ValueType Address1, SByte min, SByte max, Boolean Read_Only1)
            : base(Name1, Address1, min, max, Read_Only1) {
        }

        public SByte_Datum(String Name1, ValueType Address1, Get_Limit_Delegate min, Get_Limit_Delegate max, Boolean Read_Only1)
            : base(Name1, Address1, min, max, Read_Only1) {
        }

        public override Object Clone() {
            return CopyAsSByteDatum();
        }
    }
}
