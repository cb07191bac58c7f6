/*
 * A fractional datum built with a digit-format setting. Its name-only constructor takes the
 * address from Globals.Next_Address and is writable, while the other constructors take fixed or
 * delegate limits. Clone returns the result of CopyAsUDWord_F_Datum.
 */
using System;

namespace SellaLia
{
    public partial class UDWord_F_Datum : FractionalDatumBase
    {
        public UDWord_F_Datum(string Name1, Fraction_Format_Enum digits)
            : base(Name1, Globals.Next_Address, digits, false)
        {
        }

        public UDWord_F_Datum(string Name1, System.ValueType Address1, Fraction_Format_Enum digits, double min, double max, bool Read_Only1)
            : base(Name1, Address1, digits, min, max, Read_Only1)
        {
        }

        public UDWord_F_Datum(string Name1, System.ValueType Address1, Fraction_Format_Enum digits, Get_Limit_Delegate min, Get_Limit_Delegate max, bool Read_Only1)
            : base(Name1, Address1, digits, min, max, Read_Only1)
        {
        }

        public override Object Clone()
        {
            return CopyAsUDWord_F_Datum();
        }
    }
}
