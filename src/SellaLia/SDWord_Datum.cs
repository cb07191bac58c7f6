/*
 * SDWord_Datum is the concrete SDWordDatumBase: its constructors pass name, address, limits (as
 * values or as limit delegates) and the read-only flag to the base, and Clone returns the deep
 * copy CopyDatum builds.
 */
using System.Windows.Forms;



namespace SellaLia
{
    public partial class SDWord_Datum : SDWordDatumBase
    {
        public SDWord_Datum(string Name1, System.ValueType Address1, int min, int max, bool Read_Only1)
            : base(Name1, Address1, min, max, Read_Only1)
        {
        }

        public SDWord_Datum(string Name1, System.ValueType Address1, Get_Limit_Delegate min, Get_Limit_Delegate max, bool Read_Only1)
            : base(Name1, Address1, min, max, Read_Only1)
        {
        }

        /// <summary>
        /// Deep-copy clone-ing
        /// </summary>
        /// <returns></returns>
        public override object Clone()
        {
            return this.CopyDatum();
        }

    }
}
