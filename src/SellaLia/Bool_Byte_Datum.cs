/*
 * A concrete byte-backed boolean datum: its constructors pass their arguments to
 * BoolByteDatumBase, the name-only one writable, and Clone returns CreateBoolCopy's duplicate.
 */
namespace SellaLia
{
    public partial class Bool_Byte_Datum : BoolByteDatumBase
    {
        public Bool_Byte_Datum(string Name1)
            : base(Name1, false) { }

        public Bool_Byte_Datum(string Name1, System.ValueType Address1, bool Read_Only)
            : base(Name1, Address1, Read_Only) { }

        public override object Clone()
        {
            return this.CreateBoolCopy();
        }
    }
}
