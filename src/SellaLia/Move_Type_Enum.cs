/*
 * Byte codes for move and output commands, with explicit hex values and gaps between groups.
 */
namespace SellaLia {
    public enum Move_Type_Enum : byte {
        stop_override       = 0x00,
        find_center_manual  = 0x07,
        hold_in_reset       = 0x10,
        incremental_move    = 0x11,
        absolute_move       = 0x12,
        
        /// <summary>
        /// Set_Out1 through Set_CAN_Shutdown are consecutive codes, 0x1E to 0x21.
        /// </summary>
        Set_Out1            = 0x1E,
        
        Set_Flex1           = 0x1F,
        Set_Flex2           = 0x20,
        Set_CAN_Shutdown    = 0x21
    };
}
