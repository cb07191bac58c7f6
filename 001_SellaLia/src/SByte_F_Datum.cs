namespace SellaLia
{
    public partial class SByte_F_Datum : FractionSByteDatumBase
    {
        public override object Clone()
        {
            return this.CreateSByteCopy();
        }
    }
}
