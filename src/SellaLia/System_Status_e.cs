/*
 * Declares byte-backed enumerations of status, motor, speed, mode and command codes; every member
 * has an explicit value, either a literal or another member's.
 */
namespace SellaLia {
    /// <summary>
    /// Values run without gaps from 0x00 to 0x10, so a test such as status &gt;= low holds for low
    /// through above_high but also for manual_ht, Hold and Preset.
    /// </summary>
    public enum System_Status_e : byte
    {
        StartUp             = 0x00,
        power_up_tests      = 0x01,
        Disable             = 0x02,
        Manual_test         = 0x03,
        full_exhaust        = 0x04,
        pressure_low        = 0x05,
        on_bumpers          = 0x06,
        below_low           = 0x07,
        low                 = 0x08,
        below_normal        = 0x09,
        normal              = 0x0A,
        above_normal        = 0x0B,
        high                = 0x0C,
        above_high          = 0x0D,
        manual_ht           = 0x0E,
        Hold                = 0x0F,
        Preset              = 0x10,
        // the resting positions of the height presets
        Dead_Lowered        = low,
        Dead_Standard       = normal,
        Dead_Raised         = high
    };

    public enum mtr_dir_e   : byte
    {
        /// <summary>
        /// STOP is zero, so a new or zeroed value reads as STOP; DISABLED and DISABLE below work
        /// the same way.
        /// </summary>
        STOP            = 0x00,
        REV             = 0x01,
        FWD             = 0x02
    };
    public enum mtr_mode_e  : byte
    {
        DISABLED        = 0x00,
        NORMAL          = 0x01,
        FIND_CTR_MANUAL = 0x02,
        UPDATE_CTR      = 0x03,
        LIMP_CTR        = 0x04
    };
    public enum mtr_move_e  : byte
    {
        DISABLE         = 0x00,
        HOLD            = 0x01,
        GO              = 0x02,
        BACKOFF         = 0x03
    };
    public enum speed_state_e : byte
    {
        /// <summary>
        /// No member is zero, so default(speed_state_e) matches no name; invalid and not_rcvd sit
        /// at 0x1E and 0x1F, apart from the 0x10 to 0x15 run.
        /// </summary>
        stopped     = 0x10,
        crawl       = 0x11,
        slow        = 0x12,
        med         = 0x13,
        fast        = 0x14,
        highway     = 0x15,
        invalid     = 0x1E,
        not_rcvd    = 0x1F
    };
    /// <summary>
    /// Shared names carry other numbers than in System_Status_e, and a cast keeps the number:
    /// (susp_mode_e)System_Status_e.low is normal, both 0x08.
    /// </summary>
    public enum susp_mode_e     : byte
    {
        starting_up         = 0x00,
        power_up_tests      = 0x01,
        disabled            = 0x02,
        manual_test         = 0x03,
        full_exhaust        = 0x04,
        rear_dump           = 0x05,
        rear_lowest         = 0x06,
        low                 = 0x07,
        normal              = 0x08,
        rear_high           = 0x09,
        manual_ht           = 0x0A,
        hold                = 0x0B,
        susp_preset         = 0x0C
    };

    public enum tag_mode_e      : byte
    {
        starting_up     = 0x00,
        disabled        = 0x01,
        full_exhaust    = 0x02,
        lowest          = 0x03,
        traction        = 0x04,
        manual_ratio    = 0x05,
        balance         = 0x06,
        normal          = 0x07,
        hold            = 0x08
    };

    public enum cmnd_type_e : byte  {
        MODE            = 0x00,
        EXIT_MODE       = 0x01,
        REBOOT          = 0x02,
        COM_SILENCE     = 0x03,
        MOVE            = 0x04,
        Select_Command  = REBOOT    // the firmware loader's reset into the bootloader
    };

}
