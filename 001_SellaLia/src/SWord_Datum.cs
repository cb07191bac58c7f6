using System;


namespace SellaLia
{
    /// <summary>
    /// Type for holding a variable that is a signed 16 bit quantity.
    /// </summary>
    public partial class SWord_Datum : WordDatumBase2
    {
        /// <summary>
        /// <inheritdoc cref="DatumBase4.Clone()"/>
        /// </summary>
        /// <returns></returns>
        public override object Clone()
        {
            return CopyToWordDatum();
        }

    }

}
