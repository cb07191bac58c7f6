/*
 * Byte-sized height presets numbered 0 to 7, with undefined at 0 as the default.
 */
namespace SellaLia
{
    public enum Height_Preset_e : byte {
        undefined   = 0,
        full_exhaust    = 1,
        on_bumpers  = 2,
        low           = 3,
        normal        = 4,
        high          = 5,
        manual_ht     = 6, 
        hold          = 7
    };



}
