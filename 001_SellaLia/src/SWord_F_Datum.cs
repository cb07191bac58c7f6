namespace SellaLia
{
    public partial class SWord_F_Datum : FractionSWordDatumBase
    {
        public override object Clone()
        {
            return this.CreateSWordCopy();
        }
    }
}
