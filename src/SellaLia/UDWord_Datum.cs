/*
 * A concrete unsigned 32-bit datum whose constructors all forward to UDWordDatumBase. Clone
 * returns the deep copy built by CopyDatum. The static clear_next_address rewinds the shared
 * address counter that constructors without an address draw from.
 */
using System.Windows.Forms;

namespace SellaLia
{
    public partial class UDWord_Datum : UDWordDatumBase
    {
        /// <summary>
        /// Takes its address from Globals.Next_Address, is not read-only, and uses the full uint
        /// range set by set_defaults_max_min.
        /// </summary>
        public UDWord_Datum(string Name1)
            : base(Name1, false)
        {
        }

        public UDWord_Datum(string Name1, System.ValueType Address1, uint min, uint max, bool Read_Only1)
            : base(Name1, Address1, min, max, Read_Only1)
        {
        }

        public UDWord_Datum(string Name1, System.ValueType Address1, Get_Limit_Delegate min, Get_Limit_Delegate max, bool Read_Only1)
            : base(Name1, Address1, min, max, Read_Only1)
        {
        }

        /// <summary>
        /// After this call, the next datum built without an explicit address gets address 0, and
        /// later ones follow from there.
        /// </summary>
        public static void clear_next_address() {
            Globals.Next_Address = 0;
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
