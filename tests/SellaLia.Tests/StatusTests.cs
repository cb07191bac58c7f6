/*
 * Checks the wrapper classes that decode a raw status byte or word into named bits, fields, scaled
 * values and display strings. Several tests change Value after construction and read again,
 * showing that each member decodes from the current raw value. Many also compare a null reference
 * with == and call Dispose twice. The last test checks the packet log list, which writes rows into
 * a fixed-size ring.
 */
using System;
using System.Drawing;
using SellaLia;
using Xunit;

public class StatusTests
{
    [Fact]
    public void Motor_fault_register_names_its_set_bits()
    {
        var reg = new Motor_Fault_Reg_Class(0) { Value = 0x9A05 };   // bits 15, 12, 11, 9, 2, 0
        Assert.True(reg.OvercurrentAPosHigh && reg.OvercurrentAMinHigh && reg.OpenLoadPhaseB && reg.FaultCodeFlag);
        Assert.False(reg.OvercurrentAPosLow || reg.OpenLoadPhaseA || reg.StallDetect || reg.TemperatureWarning);
        // Each set flag gives one line ending in NewLine, so six set bits split into six names
        // plus a trailing empty string.
        Assert.Equal(new[] { "Fault Code Flag Set", "Overcurrent A Pos High side", "Overcurrent A Min High side", "Open Load Phase B",
            "VBB Undervoltage Set", "VBB Overvolage Flag Set", "" }, reg.ToString().Split(new[] { Environment.NewLine }, StringSplitOptions.None));
        reg.Value = 0x4000;
        Assert.True(reg.TemperatureWarning);
        reg.Dispose();
        // A second Dispose must be harmless.
        reg.Dispose();
    }

    [Fact]
    public void Motor_and_system_status_split_their_byte_into_fields()
    {
        // 0xA3 is 1010 0011. The top two bits give dir, the next two give move, and the low three
        // give mode.
        var motor = new Motor_Status_Class(0xA3);   // dir 10, move 10, mode 011
        Assert.Equal(mtr_mode_e.UPDATE_CTR, motor.mode);
        Assert.Equal(mtr_move_e.GO, motor.move);
        Assert.Equal(mtr_dir_e.FWD, motor.dir);
        Assert.Equal("udctr, go, fwd", motor.ToString());
        // The long form appends the raw byte in binary, grouped by nibble, then a trailing space.
        Assert.Equal("udctr, go, fwd (b 1010 0011) ", motor.ToString(ConvEnumStrEnum.Discription | ConvEnumStrEnum.Long));

        // 0x8A splits into a 2-bit override (10) and a 6-bit status (001010).
        var system = new System_Status_Class(0x8A);   // override 10, status 001010
        Assert.Equal(System_Status_e.normal, system.Status);
        Assert.Equal(Mode_Ovrrd_Stat_e.RS485, system.Mode_Override);
        Assert.Equal("Normal", system.ToString());
        system.Value = 0x4E;
        Assert.Equal(Mode_Ovrrd_Stat_e.J1939, system.Mode_Override);
        // 0x4E gives override 01 (J1939). The number in parentheses is the whole byte, 78, not the
        // 6-bit status.
        Assert.Equal("Manual Height (78)", system.ToString(ConvEnumStrEnum.Discription | ConvEnumStrEnum.Long));
    }

    [Fact]
    public void Current_status_control_flags_and_fault_codes_read_one_bit_each()
    {
        var current = new Current_Status_Class(0xA5);   // bits 7, 5, 2, 0
        Assert.True(current.Out_1_On && current.Flex_2_On && current.Valve_Filling && current.Errors_Present);
        Assert.False(current.Flex_1_On || current.CAN_Bus_Active || current.Valve_Exhausting || current.Warnings_Present);
        // This class's ToString shows the raw byte in binary instead of flag names.
        Assert.Equal("b 1010 0101", current.ToString());

        var flags = new Control_Flags_Class(0x8E01);   // bits 15, 11, 10, 9, 0
        Assert.True(flags.enabled && flags.engine_running && flags.dump_input && flags.raise_input && flags.sw_flex_1_0V);
        Assert.False(flags.vehicle_stopped || flags.ignition || flags.footbrake || flags.sw_out_1_12V);

        var faults = new Fault_Codes_Class(0x8011);   // bits 15, 4, 0
        Assert.True(faults.is_set(Faultcodes_Enum.FC_11) && faults.is_set(Faultcodes_Enum.FC_21) && faults.is_set(Faultcodes_Enum.FC_44));
        Assert.False(faults.is_set(Faultcodes_Enum.FC_12));
        Assert.Equal("b 1000 0000 0001 0001", faults.ToString());
        // a null check compares, and a second Dispose frees nothing twice
        Assert.True((Current_Status_Class)null == null && (Control_Flags_Class)null == null && (Fault_Codes_Class)null == null && faults != null);
        faults.Dispose();
        faults.Dispose();
    }

    [Fact]
    public void Height_flags_show_one_letter_per_flag()
    {
        var ht = new Ht_Flags_Class(0x95);   // sensor error, fast adjust, below, below setpoint
        Assert.True(ht.sens_err && ht.fast_adjust && ht.below && ht.below_setpt);
        Assert.False(ht.above || ht.long_adjust);
        Assert.Equal("E  -  -  A  F  A", ht.ToString());
        // 0x95 is 149. AS_VALUE appends it in decimal, and AS_VALUE alone prints only the number.
        Assert.Equal("E  -  -  A  F  A (149)", ht.ToString(ConvEnumStrEnum.AS_STRING | ConvEnumStrEnum.AS_VALUE));
        Assert.Equal("149", ht.ToString(ConvEnumStrEnum.AS_VALUE));
        Assert.True((Ht_Flags_Class)null == null && ht != null);
        ht.Dispose();
        ht.Dispose();
    }

    [Fact]
    public void Speed_suspension_and_tag_modes_know_their_valid_range()
    {
        // 0x13 (19) is a valid state; 0x05 is not, and its string is "invalid".
        var speed = new Speed_State_Class((speed_state_e)0x13);
        Assert.True(speed.valid);
        Assert.Equal("med (19)", speed.ToString(ConvEnumStrEnum.AS_STRING | ConvEnumStrEnum.AS_VALUE));
        speed.Value = (speed_state_e)0x05;
        Assert.False(speed.valid);
        Assert.Equal("invalid", speed.ToString());

        Assert.Equal("rear_dump", new Susp_Mode_Class((susp_mode_e)5).ToString());
        Assert.False(new Susp_Mode_Class((susp_mode_e)12).valid);
        Assert.Equal("hold (8)", new Tag_Mode_Class((tag_mode_e)8).ToString(ConvEnumStrEnum.Discription | ConvEnumStrEnum.Long));
        Assert.Equal("invalid", new Tag_Mode_Class((tag_mode_e)9).ToString());
        Assert.True((Speed_State_Class)null == null && (Susp_Mode_Class)null == null && (Tag_Mode_Class)null == null && speed != null);
    }

    [Fact]
    public void Engine_rpm_byte_scales_in_three_ranges()
    {
        var rpm = new CAN_Engine_RPM_Class(222);
        Assert.Equal(4900, rpm.Converted);   // (222 - 173) * 100
        rpm.Value = 146;
        Assert.Equal(1050, rpm.Converted);   // (146 - 125) * 50
        rpm.Value = 60;
        Assert.Equal(150, rpm.Converted);    // (60 - 45) * 10
        rpm.Value = 40;
        // Below the lowest range the byte is the rpm itself: 40 stays 40.
        Assert.Equal(40, rpm.Converted);
        // The setter inverts the middle range: 1050 / 50 + 125 = 146.
        rpm.Converted = 1050;
        Assert.Equal(146, rpm.Value);
    }

    [Fact]
    public void Voltage_and_temperatures_convert_adc_counts()
    {
        Assert.Equal(2.5f, new Voltage_Class(512, 10, 5.0).Voltage, 3);          // 512 * 5 / 1024
        var board = new Board_Temp_Class(400, 10, 5.0);                          // scale 4
        Assert.Equal(77.2f, board.Temperature_C, 2);                             // 400 * 1.272 / 4 - 50
        Assert.Equal(171.0f, board.Temperature_F, 2);                            // 400 * 2.29 / 4 - 58
        var motor = new Motor_Temp_Class(404, 10, 5.0);
        Assert.Equal(39.0f, motor.Temperature_C, 2);                             // 120 - (404 - 304) * 3.24 / 4
        Assert.Equal(102.25f, motor.Temperature_F, 2);                           // 248 - 100 * 5.83 / 4
        Assert.True((Voltage_Class)null == null && (Board_Temp_Class)null == null && motor != null);
    }

    [Fact]
    public void Test_suite_info_reads_state_and_last_failed_test()
    {
        // The high byte 0x05 is read as the last failed test and the low byte as the completed
        // suite number 2.
        var info = new Test_Suite_Info_Class(0x0502);
        Assert.Equal(Test_Suite_State_Enum.All_Passed, info.State);
        Assert.Equal(5, info.Last_test_failed);
        Assert.False(info.All_tests_passed);
        Assert.Equal(2, info.TestSuiteNo_Complete);
        info.Last_test_failed = 7;
        // Setting Last_test_failed rewrites only the high byte: 7 gives 0x0702.
        Assert.Equal(0x0702, info.value);
        info.Last_test_failed = 0;
        Assert.Equal(0, info.Last_test_failed);
        info.Last_test_failed = -1;
        Assert.Equal(-1, info.Last_test_failed);
        info.value = 0x0000;
        // Setting 0 or -1 reads back as set, but a raw value of 0x0000 reads as -1 with all tests
        // passed.
        Assert.Equal(-1, info.Last_test_failed);
        Assert.True(info.All_tests_passed);
        Assert.Equal(1, info.TestSuiteNo_Complete);
    }

    [Fact]
    public void Packet_log_writes_rows_in_a_ring_and_blanks_the_next()
    {
        // With three rows, two prints fill rows 0 and 1. The third print writes row 2 and blanks
        // row 0, the next slot to be written.
        var log = new ListBox_Custom { lbxLogData_Size = 3 };
        log.Print_Packet("PP 1", Color.Red);
        log.Print_Packet("PP 2", Color.Blue);
        Assert.Equal(new[] { "PP 1", "PP 2", "" }, log.LogDataList);
        log.Print_Packet("PP 3", Color.Red);
        Assert.Equal(new[] { "", "PP 2", "PP 3" }, log.LogDataList);
        // Each row keeps the colour of the brush it was printed with.
        Assert.Equal(Color.Red, ((SolidBrush)log.LogDataBCList[2]).Color);
    }
}
