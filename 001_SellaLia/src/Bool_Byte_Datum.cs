namespace SellaLia
{
    public partial class Bool_Byte_Datum : BoolByteDatumBase
    {
        public override object Clone()
        {
            return this.CreateBoolCopy();
        }
    }
}
