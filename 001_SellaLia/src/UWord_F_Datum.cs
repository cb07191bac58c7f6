namespace SellaLia
{
    public partial class UWord_F_Datum : FractionUWordDatumBase
    {
        public override object Clone()
        {
            return this.CreateUWordCopy();
        }
    }
}
