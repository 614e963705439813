/*
 * Holds the two coefficients a and b of a linear conversion, read by position from Params and
 * parsed with the invariant culture on each access; T_COMPU_METHOD uses a as the factor and b as
 * the offset.
 */
using System.Collections.Generic;

namespace ASAP2Lib.Sections
{
    public class T_COEFFS_LINEAR : SectionBase
    {
        public enum Fields : int
        {
            F_a = 0,
            F_b = 1,
        }

        public T_COEFFS_LINEAR(KeyWords.Value v, List<string> items)
            : base(v, items)
        {
            ProcessParams<Fields>();
        }


        public float P_a
        {
            get
            {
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
    }
}
