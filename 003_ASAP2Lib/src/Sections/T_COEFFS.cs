/*
 * Holds six coefficients, a to f, each read from Params by its Fields position and parsed to float
 * every time it is read. T_COMPU_METHOD fetches this section for its T_RAT_FUNC conversions and
 * uses all six as the coefficients of its rational formulas.
 */
using System.Collections.Generic;

namespace ASAP2Lib.Sections
{
    public class T_COEFFS : SectionBase
    {
        /// <summary>
        /// The enum values are the parameter positions, so reordering them changes which text each
        /// accessor parses.
        /// </summary>
        public enum Fields : int
        {
            F_a = 0,
            F_b = 1,
            F_c = 2,
            F_d = 3,
            F_e = 4,
            F_f = 5,
        }

        public T_COEFFS(KeyWords.Value v, List<string> items)
            : base(v, items)
        {
            ProcessParams<Fields>();
        }


        public float P_a
        {
            get
            {
                // The invariant culture makes "0.25" read as a quarter on any locale; text that is
                // not a number throws FormatException when the property is read.
                return float.Parse(Params[(int)Fields.F_a],
                    System.Globalization.NumberFormatInfo.InvariantInfo);
            }
        }
        public float P_b
        {
            get
            {
                return float.Parse(Params[(int)Fields.F_b],
                    System.Globalization.NumberFormatInfo.InvariantInfo);
            }
        }
        public float P_c
        {
            get
            {
                return float.Parse(Params[(int)Fields.F_c],
                    System.Globalization.NumberFormatInfo.InvariantInfo);
            }
        }
        public float P_d
        {
            get
            {
                return float.Parse(Params[(int)Fields.F_d],
                    System.Globalization.NumberFormatInfo.InvariantInfo);
            }
        }
        public float P_e
        {
            get
            {
                return float.Parse(Params[(int)Fields.F_e],
                    System.Globalization.NumberFormatInfo.InvariantInfo);
            }
        }
        public float P_f
        {
            get
            {
                return float.Parse(Params[(int)Fields.F_f],
                    System.Globalization.NumberFormatInfo.InvariantInfo);
            }
        }

    }
}
