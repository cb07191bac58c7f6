/*
 * Static helpers that turn device IDs and height presets into display text, and presets into
 * system-status values. The first ID_Name_Text picks its wording from which entries of a
 * device-presence array are set, while the second returns fixed wording that covers both cases.
 * Values that no case handles fall back to "", "Undefined" or StartUp.
 */
using System;

namespace SellaLia
{
    public static class Datatypes  // These methods aren't classes so can't
                                   // attach methods to Enum. must close in static
                                   // class.
    {
        /// <summary>
        /// devicesAvailable is indexed by position. The rear and mid cases read entries 5 and 7
        /// directly, so the array needs at least eight entries for them.
        /// </summary>
        public static string ID_Name_Text(ID_types_e id, bool[] devicesAvailable)
        {
            switch (id)
            {
                case ID_types_e.Trial:
                    // Starts at entry 1, so entry 0 is ignored: { true, false, false } gives "Only
                    // Axle", as does a one-entry array, where the loop never runs.
                    for (int i = 1; i < devicesAvailable.GetLength(0); i++)
                    {
                        if (devicesAvailable[i])
                            return "Trial";
                    }
                    return "Only Axle";
                case ID_types_e.Control_Panel:
                    return "Control Panel";
                case ID_types_e.LFront_Axle_Valve:
                    return "Left Front Axle";
                case ID_types_e.RFront_Axle_Valve:
                    return "Right Front Axle";
                case ID_types_e.LRear_Axle_Valve:
                    // When entry 5 is false, the left rear device is labelled as the only rear
                    // axle.
                    if (devicesAvailable[5])
                        return "Left Rear Axle";
                    else
                        return "Only Rear Axle";
                case ID_types_e.RRear_Axle_Valve:
                    return "Right Rear Axle";
                case ID_types_e.LMid_Axle_Valve:
                    // The mid axle gets the same treatment, based on entry 7.
                    if (devicesAvailable[7])
                        return "Left Mid Axle";
                    else
                        return "Only Mid Axle";
                case ID_types_e.RMid_Axle_Valve:
                    return "Right Mid Axle";
                case ID_types_e.Aux_ECU_1:
                    return "Aux. ECU #1";
                case ID_types_e.Aux_ECU_2:
                    return "Aux. ECU #2";
                case ID_types_e.Sensor_1:
                    return "Sensor #1";
                case ID_types_e.Sensor_2:
                    return "Sensor #2";
                case ID_types_e.Sensor_3:
                    return "Sensor #3";
                case ID_types_e.Sensor_4:
                    return "Sensor #4";
                case ID_types_e.Diagnostic_Computer:
                    return "Diagnostic Computer";
                default:
                    return "";
            }

        }

        /// <summary>
        /// Used when presence is not known, so each name that depends on presence names both
        /// alternatives.
        /// </summary>
        public static string ID_Name_Text(ID_types_e id)
        {
            switch (id)
            {
                case ID_types_e.Trial:
                    return "Trial/Only";
                case ID_types_e.Control_Panel:
                    return "Control Panel";
                case ID_types_e.LFront_Axle_Valve:
                    return "Left Front Axle";
                case ID_types_e.RFront_Axle_Valve:
                    return "Right Front Axle";
                case ID_types_e.LRear_Axle_Valve:
                    return "Left/only Rear Axle";
                case ID_types_e.RRear_Axle_Valve:
                    return "Right Rear Axle";
                case ID_types_e.LMid_Axle_Valve:
                    return "Left/only Mid Axle";
                case ID_types_e.RMid_Axle_Valve:
                    return "Right Mid Axle";
                case ID_types_e.Aux_ECU_1:
                    return "Aux. ECU #1";
                case ID_types_e.Aux_ECU_2:
                    return "Aux. ECU #2";
                case ID_types_e.Sensor_1:
                    return "Sensor #1";
                case ID_types_e.Sensor_2:
                    return "Sensor #2";
                case ID_types_e.Sensor_3:
                    return "Sensor #3";
                case ID_types_e.Sensor_4:
                    return "Sensor #4";
                case ID_types_e.Diagnostic_Computer:
                    return "Diagnostic Computer";
                default:
                    return "";
            }

        }







        public static string Height_Preset_ToString(Height_Preset_e height_status)
        {
            switch (height_status)
            {
                case Height_Preset_e.full_exhaust:
                    return "Full Exhaust";
                case Height_Preset_e.on_bumpers:
                    return "On Bumpers";
                case Height_Preset_e.low:
                    return "Lowered";
                case Height_Preset_e.normal:
                    return "Standard";
                case Height_Preset_e.high:
                    return "Raised";
                case Height_Preset_e.manual_ht:
                    return "Manual Height";
                case Height_Preset_e.hold:
                    return "Hold";
                default:
                    return "Undefined";
            }
        }

        /// <summary>
        /// Maps each preset to the System_Status_e member of the same meaning (hold maps to Hold);
        /// any other value maps to StartUp.
        /// </summary>
        public static System_Status_e toSystem_Status(Height_Preset_e height_status)
        {

            switch (height_status)
            {
                case Height_Preset_e.full_exhaust:
                    return System_Status_e.full_exhaust;
                case Height_Preset_e.on_bumpers:
                    return System_Status_e.on_bumpers;
                case Height_Preset_e.low:
                    return System_Status_e.low;
                case Height_Preset_e.normal:
                    return System_Status_e.normal;
                case Height_Preset_e.high:
                    return System_Status_e.high;
                case Height_Preset_e.manual_ht:
                    return System_Status_e.manual_ht;
                case Height_Preset_e.hold:
                    return System_Status_e.Hold;
                default:
                    return System_Status_e.StartUp;
            }
        }




    }
}
