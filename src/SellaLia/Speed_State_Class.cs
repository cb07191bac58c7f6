/*
 * Wraps a speed_state_e value in a reference type that marks each assigned value as valid or not.
 * Instances compare by that value and render it as its name, as its byte number, or both. The
 * constructor goes through the Value setter, so the validity flag is set from the start.
 */
using System;
using System.Linq;
using System.Text;

namespace SellaLia
{
    public class Speed_State_Class
    {
        /// <summary>
        /// Set only by the Value setter and read through valid.
        /// </summary>
        bool the_valid;
        speed_state_e Speed_State;

        public bool valid
        {
            get { return the_valid; }
        }

        public speed_state_e Value
        {
            get { return Speed_State; }
            set
            {
                Speed_State = value;
                // Both invalid and not_rcvd count as valid here, because the flag only says the
                // value is a named member. An out-of-range number cast to speed_state_e falls to
                // default and clears the flag.
                switch (value)
                {
                    case speed_state_e.stopped:
                    case speed_state_e.crawl:
                    case speed_state_e.slow:
                    case speed_state_e.med:
                    case speed_state_e.fast:
                    case speed_state_e.highway:
                    case speed_state_e.invalid:
                    case speed_state_e.not_rcvd:
                        the_valid = true;
                        break;
                    default:
                        the_valid = false;
                        break;

                }
            }
        }

        public Speed_State_Class(speed_state_e _The_Value)
        {
            Value = _The_Value;
        }


        /// <summary>
        /// Two non-null instances are equal when their stored states match. Otherwise the object
        /// casts force reference comparison, so two nulls are equal and null against an instance is
        /// not.
        /// </summary>
        public static bool operator == (Speed_State_Class A, Speed_State_Class B)
        {
            if (((object)A != null) && ((object)B != null)){
                return (A.Speed_State == B.Speed_State);
            }
            else {
                return (object)A == (object)B; 
            }
        }

        public static bool operator !=(Speed_State_Class A, Speed_State_Class B)
        {
            return !(A == B);
        }



        public override string ToString()
        {
            return ToString(ConvEnumStrEnum.AS_STRING);
        }


        public virtual string ToString(ConvEnumStrEnum options)
        {
            StringBuilder SB;
            string o;

            // AS_VALUE yields the state as its byte number; without it o stays null and no number
            // is shown.
            if (((byte)options & (byte)ConvEnumStrEnum.AS_VALUE) != 0)
            {
                var value = Speed_State;
                o = Convert.ToString((byte)value);
            }
            else
            {
                o = null;
            }

            if (((byte)options & (byte)ConvEnumStrEnum.AS_STRING) != 0)
            {
                SB = new StringBuilder();

                switch (Speed_State)
                {
                    case speed_state_e.stopped:
                        SB.Append("stopped");
                        break;
                    case speed_state_e.crawl:
                        SB.Append("crawl");
                        break;
                    case speed_state_e.slow:
                        SB.Append("slow");
                        break;
                    case speed_state_e.med:
                        SB.Append("med");
                        break;
                    case speed_state_e.fast:
                        SB.Append("fast");
                        break;
                    case speed_state_e.highway:
                        SB.Append("highway");
                        break;
                    case speed_state_e.invalid:
                        SB.Append("invalid");
                        break;
                    case speed_state_e.not_rcvd:
                        SB.Append("not_rcvd");
                        break;
                    // Numbers outside the named members render as invalid, which matches the valid
                    // flag being false for them.
                    default:
                        SB.Append("invalid");
                        break;
                }

                // With both flags set, the name is followed by a space and the byte number in
                // parentheses.
                if (o != null)
                {
                    SB.AppendFormat(" ({0})", o);
                }

                return SB.ToString();
            }

            // Reached only without AS_STRING: returns the number string, or null when neither flag
            // is set.
            return o;
        }

    }

}
