/*
 * Byte codes naming decimal precision, from tenths up to ten-thousandths.
 */
namespace SellaLia
{
    public enum Fraction_Format_Enum : byte {
        _10ths        = 1,
        _100ths       = 2,
        _1000ths      = 3,
        _10000ths     = 4,
        one_decimal   = _10ths
    };



}
