/*
 * Describes a fixed axis by an offset, a step distance and a point count, and produces the axis
 * values as formatted strings. Get_PHYS_Values computes offset + i × distance for each of the
 * P_Numberapo points and formats each one with FormatNumberToString.
 */
using System;
using System.Collections.Generic;

namespace ASAP2Lib.Sections
{
    public class T_FIX_AXIS_PAR_DIST : SectionBase
    {
        public enum Fields : int
        {
            F_Offset = 0,
            F_Distance = 1,
            F_Numberapo = 2,
        }

        public T_FIX_AXIS_PAR_DIST(KeyWords.Value v, List<string> items)
            : base(v, items)
        {
            ProcessParams<Fields>();
        }


        //----------------------------------------------
        //
        //  ACCESSORS
        //
        //----------------------------------------------
        public Int16 P_Offset
        {
            get
            {
                return Convert.ToInt16(Params[(int)Fields.F_Offset]);
            }
        }
        public Int16 P_Distance
        {
            get
            {
                return Convert.ToInt16(Params[(int)Fields.F_Distance]);
            }
        }
        public UInt16 P_Numberapo
        {
            get
            {
                return Convert.ToUInt16(Params[(int)Fields.F_Numberapo]);
            }
        }

        //----------------------------------------------
        //
        //  PRIVATE FNCS
        //
        //----------------------------------------------
        private string FormatNumberToString(float a, string format_str)
        {
            // Wraps the expression from Common.GetFormatExpression into a composite format
            // "{0:…}", formats with the current culture, and then replaces every comma with a dot,
            // so a locale that writes 2,5 yields 2.5.
            return String.Format("{0:" + Common.GetFormatExpression(format_str) + "}", a).Replace(",", ".");
        }

        //----------------------------------------------
        //
        //  PUBLIC FNCS
        //
        //----------------------------------------------
        public string[] Get_PHYS_Values(string format_string)
        {
            // P_Numberapo sets the array length, so a count of 0 returns an empty array.
            string[] result = new string[P_Numberapo];

            for (int i = 0; i < P_Numberapo; i++)
            {
                // The Int16 operands are promoted to int, so the sum cannot wrap before it is
                // passed as a float. Example: offset 0, distance 10 and three points give 0, 10
                // and 20 before formatting.
                result[i] = FormatNumberToString(P_Offset + (i * P_Distance), format_string);
            }

            return result;
        }
    }
}
