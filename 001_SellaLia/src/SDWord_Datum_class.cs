using System.Windows.Forms;



namespace SellaLia
{
    public partial class SDWord_Datum : SDWordDatumBase
    {
        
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
