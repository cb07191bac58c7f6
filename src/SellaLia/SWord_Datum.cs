using System;


namespace SellaLia
{
    /// <summary>
    /// Type for holding a variable that is a signed 16 bit quantity.
    /// </summary>
    public partial class SWord_Datum : SWordDatumBase
    {
        public SWord_Datum(string Name1)
            : base(Name1, false)
        {
        }

        public SWord_Datum(string Name1, ValueType Address1, short min, short max, bool Read_Only1)
            : base(Name1, Address1, min, max, Read_Only1)
        {
        }

        public SWord_Datum(string Name1, ValueType Address1, Get_Limit_Delegate min, Get_Limit_Delegate max, bool Read_Only1)
            : base(Name1, Address1, min, max, Read_Only1)
        {
        }

        /// <summary>
        /// <inheritdoc cref="DatumBase_Int16.Clone()"/>
        /// </summary>
        /// <returns></returns>
        public override object Clone()
        {
            return CopyAsSWordDatum();
        }

    }

}
