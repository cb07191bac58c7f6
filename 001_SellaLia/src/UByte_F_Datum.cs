namespace SellaLia
{
    public partial class UByte_F_Datum : FractionUByteDatumBase
    {
        public override object Clone()
        {
            return this.CreateUByteCopy();
        }
    }
}
