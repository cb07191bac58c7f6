namespace SellaLia
{
    public partial class SDWord_F_Datum : FractionalDatumBase
    {
        public override object Clone()
        {
            return this.CopyAsSDWordDatum();
        }
    }
}
