using System;
using System.Windows.Forms;
#if DEBUG
#else
#endif

namespace SellaLia
{
    public partial class UWord_Datum : WordDatumBase
    {
        #region Constructor
        public UWord_Datum(String Name1)
            : base(Name1, false)
        {
        }

        public UWord_Datum(String Name1, System.ValueType Address1)
            : base(Name1, Address1, false)
        {
        }

        public UWord_Datum(String Name1, System.ValueType Address1, Boolean Read_Only1)
            : base(Name1, Address1, Read_Only1)
        {
        }

        public UWord_Datum(String Name1, System.ValueType Address1, UInt16 min, UInt16 max, Boolean Read_Only1)
            : base(Name1, Address1, min, max, Read_Only1)
        {
        }

        public UWord_Datum(String Name1, System.ValueType Address1, Get_Limit_Delegate min, Get_Limit_Delegate max, Boolean Read_Only1)
            : base(Name1, Address1, min, max, Read_Only1)
        {
        }
        #endregion --Constructor

        #region Datum_Convert_Interface_Members
        public override Object Clone()
        {
            return CreateUWordDatum();
        }
        #endregion --Datum_Convert_Interface_Members
     }
}
