/*
 * Byte-sized codes naming the kind of data or memory area an access targets, numbered 0 through 6.
 */
namespace SellaLia
{
    public enum Data_Type_Enum : byte
    {
        Selected_Data   = 0,
        NVM             = 1,
        Flash_Memory_Constants = 2,

        Special_Locations = 3,

        RAM_Direct_access = 4,

        EEPROM_Direct_access = 5,

        Flash_Access        = 6
    };
}
