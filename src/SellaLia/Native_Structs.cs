using System.Runtime.InteropServices;

// The native parts of the status wrappers (Status_Classes.cs, Control_Flags_Class.cs, Ht_Flags_Class.cs,
// Fault_Codes_Class.cs): the raw status fields, bit 0 = least significant bit.
namespace SellaLia
{
    // Test suite info, 16 bits: bits 0-1 Test_Suite_State_Enum, byte 1 the last failed test
    // (0 = none failed).
    [StructLayout(LayoutKind.Explicit, Size = 2)]
    public struct info_u { }

    // Motor fault register, 16 bits: 0 overcurrent A+ high side, 1 A+ low side, 2 A- high side,
    // 3 A- low side, 4-7 the same for B, 8 open load phase A, 9 open load phase B, 10 stall,
    // 11 VBB undervoltage, 12 VBB overvoltage, 13-14 temperature warning, 15 fault code flag.
    [StructLayout(LayoutKind.Explicit, Size = 2)]
    public struct mtr_flt_reg_Struct { }

    // Motor status, 8 bits: 0-2 mtr_mode_e, 4-5 mtr_move_e, 6-7 mtr_dir_e.
    [StructLayout(LayoutKind.Explicit, Size = 1)]
    public struct Motor_Status_Struct { }

    // System status, 8 bits: 0-5 System_Status_e, 6-7 Mode_Ovrrd_Stat_e.
    [StructLayout(LayoutKind.Explicit, Size = 1)]
    public struct System_Status_Struct { }

    // Current status, 8 bits: 0 Out1 on, 1 Flex1 on, 2 Flex2 on, 3 CAN bus active,
    // 4 exhausting, 5 filling, 6 warnings present, 7 errors present.
    [StructLayout(LayoutKind.Explicit, Size = 1)]
    public struct Current_Status_Struct { }

    // Control flags, 16 bits: 0-2 flex 1 at 0/5/12 V, 3-5 flex 2 at 0/5/12 V, 6-8 out 1 at 0/5/12 V,
    // 9 raise input, 10 dump input, 11 engine running, 12 vehicle stopped, 13 footbrake,
    // 14 ignition, 15 enabled.
    public struct Control_Flags_Struct
    {
        public ushort Value;
    }

    // Active fault codes, 16 bits: bit n = Faultcodes_Enum n.
    public struct Faultcodes_Struct
    {
        public ushort Value;
    }

    // Height flags, 8 bits: 0 below setpoint, 1 above setpoint, 2 below, 3 above, 4 fast adjust,
    // 5 high deviation adjust, 6 long adjust, 7 sensor error.
    public struct Ht_Flags_Struct
    {
        public byte Value;
    }
}
