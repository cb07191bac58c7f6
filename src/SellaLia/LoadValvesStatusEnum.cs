/*
 * Byte-sized load outcome: Undefined (0), Failed (1) or Succeeded (2).
 */
namespace SellaLia
{
    public enum LoadValvesStatusEnum : byte
    {
        Undefined   = 0,
        Failed      = 1,
        Succeeded   = 2
    };
}
