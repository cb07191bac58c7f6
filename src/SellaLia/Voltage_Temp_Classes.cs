/*
 * Wraps a raw ushort count and converts it to volts as count × max_voltage / 2^width_bits. The two
 * temperature classes also derive Celsius and Fahrenheit through fixed linear formulas scaled by
 * 2^(width_bits−8). Conversion factors are fixed at construction, while Value can be reassigned.
 * The == and != operators compare only the raw count.
 */
using System;

namespace SellaLia
{
    public class Voltage_Class : IVolt
    {
        /// <summary>
        /// thevalue is the raw count. cnt_to_V_factor is the number of volts per count.
        /// </summary>
        ushort thevalue;
        double cnt_to_V_factor;

        /// <summary>
        /// For width_bits 12 and max_voltage 3.3 the factor is 3.3/4096, so a count of 2048 gives
        /// 1.65.
        /// </summary>
        public virtual float Voltage
        {
            get
            {
                return Convert.ToSingle(Convert.ToDouble(thevalue) * cnt_to_V_factor);
            }
        }


        public virtual ushort Value
        {
            get
            {
                return thevalue;
            }
            set
            {
                thevalue = value;
            }
        }



        // Define the is-equal-to operator (==).
        public static bool operator ==(Voltage_Class A, Voltage_Class B)
        {
            // Two nulls are equal and one null is unequal. Otherwise only the raw counts are
            // compared, so objects built with different widths or voltages but the same count are
            // equal.
            if ((object)A == null || (object)B == null)
                return (object)A == (object)B;
            return (A.Value == B.Value);
        }

        // Define the is-not-equal-to operator (!=).
        public static bool operator !=(Voltage_Class A, Voltage_Class B)
        {
            return !(A == B);
        }

        public Voltage_Class(ushort _Value, uint width_bits, double max_voltage)
        {
            thevalue = _Value;
            // The shift is done on an int, so C# uses the shift count modulo 32.
            cnt_to_V_factor = max_voltage / Convert.ToDouble(1 << (int)width_bits);
        }


    }


    public class Board_Temp_Class : ITempVolt
    {
        ushort thevalue;
        double scale;
        double cnt_to_V_factor;

        public virtual float Voltage
        {
            get
            {
                return Convert.ToSingle(Convert.ToDouble(thevalue) * cnt_to_V_factor);
            }
        }

        public virtual float Temperature_C
        {
            get
            {
                // Example with width_bits 12, so scale is 16: count 1600 gives 1600×1.272/16 − 50
                // = 77.2.
                return (Convert.ToSingle(Convert.ToDouble(thevalue) * 1.272f / scale) - 50);
            }
        }

        public virtual float Temperature_F
        {
            get
            {
                // Same example: 1600×2.29/16 − 58 = 171.
                return (Convert.ToSingle(Convert.ToDouble(thevalue) * 2.29f / scale) - 58);
            }
        }

        public virtual ushort Value
        {
            get
            {
                return thevalue;
            }
            set
            {
                thevalue = value;
            }
        }


        // Define the is-equal-to operator (==).
        public static bool operator ==(Board_Temp_Class A, Board_Temp_Class B)
        {
            if ((object)A == null || (object)B == null)
                return (object)A == (object)B;
            return (A.Value == B.Value);
        }

        // Define the is-not-equal-to operator (!=).
        public static bool operator !=(Board_Temp_Class A, Board_Temp_Class B)
        {
            return !(A == B);
        }

        public Board_Temp_Class(ushort _Value, uint width_bits, double max_voltage)
        {
            thevalue = _Value;
            // scale is 2^(width_bits−8), for example 16 when width_bits is 12.
            scale = Convert.ToDouble((ushort)(1 << (int)(width_bits - 8)));
            cnt_to_V_factor = max_voltage / Convert.ToDouble(1 << (int)width_bits);
        }



    }


    public class Motor_Temp_Class : ITempVolt
    {
        ushort thevalue;
        ushort scale_i;
        double scale;
        double max_value;
        double cnt_to_V_factor;

        public virtual float Voltage
        {
            get
            {
                return Convert.ToSingle(Convert.ToDouble(thevalue) * cnt_to_V_factor);
            }
        }

        public virtual float Temperature_C
        {
            get
            {
                // The ushort operands are promoted to int, so counts below scale_i×76 make the
                // difference negative and the result above 120. With width_bits 12 the offset is
                // 1216: count 1216 gives 120, and count 1616 gives 120 − 400×3.24/16 = 39.
                return (float)(120.0 - Convert.ToSingle(Convert.ToDouble(thevalue - scale_i * 76) * 3.24 / scale));
            }
        }

        public virtual float Temperature_F
        {
            get
            {
                // Same example: count 1616 gives 248 − 400×5.83/16 = 102.25.
                return (float)(248.0 - Convert.ToSingle(Convert.ToDouble(thevalue - scale_i * 76) * 5.83 / scale));
            }
        }

        public virtual ushort Value
        {
            get
            {
                return thevalue;
            }
            set
            {
                thevalue = value;
            }
        }


        // Define the is-equal-to operator (==).
        public static bool operator ==(Motor_Temp_Class A, Motor_Temp_Class B)
        {
            if ((object)A == null || (object)B == null)
                return (object)A == (object)B;
            return (A.Value == B.Value);
        }

        // Define the is-not-equal-to operator (!=).
        public static bool operator !=(Motor_Temp_Class A, Motor_Temp_Class B)
        {
            return !(A == B);
        }

        public Motor_Temp_Class(ushort Value, uint width_bits, double max_voltage)
        {
            thevalue = Value;
            // scale_i stays an integer for the count offset, while scale is a double for the
            // division.
            scale_i = (ushort)(1 << (int)(width_bits - 8));
            scale = Convert.ToDouble(scale_i);
            cnt_to_V_factor = max_voltage / Convert.ToDouble(1 << (int)width_bits);
        }




    }
}
