/*
 * Selects which of a datum's two values an operation uses: the last one (0) or the next one (1).
 */
namespace SellaLia
{
    public enum Datum_Value_Enum : int
    {
        Last_Value = 0,
        Next_Value = 1
    };
}
