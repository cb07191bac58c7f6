/*
 * Byte codes identifying each node type, such as axle valves, sensors, auxiliary ECUs and the
 * control panel, with 0xFF marking an undefined ID.
 */
namespace SellaLia
{
    public enum ID_types_e : byte {
        Trial               = 0x00,
        Control_Panel       = 0x01,
        LFront_Axle_Valve   = 0x02,
        RFront_Axle_Valve   = 0x03,
        LRear_Axle_Valve    = 0x04,
        RRear_Axle_Valve    = 0x05,
        LMid_Axle_Valve     = 0x06,
        RMid_Axle_Valve     = 0x07,
        Aux_ECU_1           = 0x08,
        Aux_ECU_2           = 0x09,
        Sensor_1            = 0x0A,
        Sensor_2            = 0x0B,
        Sensor_3            = 0x0C,
        Sensor_4            = 0x0D,
        Diagnostic_Computer = 0x0E,
        QuaveVik_main_board_revC = 0x0F,   // the firmware loader's target until a device is set
        /// <summary>
        /// 0xFF lies outside the contiguous 0x00 to 0x0F range, so it cannot collide with any
        /// assigned code.
        /// </summary>
        Undefined           = 0xFF
    }
}
