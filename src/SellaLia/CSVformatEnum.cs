/*
 * CSV layout choices, with Undefined at 0 so a default-initialized value selects no layout.
 */
namespace SellaLia
{
    public enum CSVformatEnum
    {
        Undefined        = 0,
        plain            = 1,
        write_column     = 2,
        multi_plain      = 3,
        multi_write_column = 4
    };
}
