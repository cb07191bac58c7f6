/*
 * Saved-valves mode: Undefined (0), single (1) or multi (2).
 */
namespace SellaLia
{
    public enum SavedValvesEnum
    {
        Undefined   = 0,
        single      = 1,
        multi       = 2,
    }
}
