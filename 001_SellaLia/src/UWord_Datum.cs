using System;
using System.Windows.Forms;
#if DEBUG
#else
#endif

namespace SellaLia
{
    public partial class UWord_Datum : WordDatumBase
    {
        #region Datum_Convert_Interface_Members
        public override Object Clone()
        {
            return CreateUWordDatum();
        }
        #endregion --Datum_Convert_Interface_Members
     }
}
