using System.Windows.Forms;

namespace SellaLia
{
    public partial class UDWord_Datum : UDWordDatumBase
    {
        public static void clear_last_address() {
            Module1.lasat_address = 0;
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
