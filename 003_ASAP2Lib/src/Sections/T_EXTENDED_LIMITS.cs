/*
 * Holds a lower and an upper limit as text and parses each to double on read with the invariant
 * culture, bounding the result at ±3.4E+38.
 */
using System.Collections.Generic;

namespace ASAP2Lib.Sections
{
    public class T_EXTENDED_LIMITS : SectionBase
    {
        public enum Fields : int
        {
            F_LowerLimit = 0,
            F_UpperLimit = 1,
        }

        public T_EXTENDED_LIMITS(KeyWords.Value v, List<string> items)
            : base(v, items)
        {
            ProcessParams<Fields>();
        }


        public double P_LowerLimit
        {
            get
            {
                double result = double.Parse(Params[(int)Fields.F_LowerLimit],
                    System.Globalization.NumberFormatInfo.InvariantInfo);
                // Values below -3.4E+38 are raised to it, so -1E+40 reads as -3.4E+38; the upper
                // limit is capped the same way at +3.4E+38.
                return result < -3.4E+38 ? -3.4E+38 : result;
            }
        }
        public double P_UpperLimit
        {
            get
            {
                double result = double.Parse(Params[(int)Fields.F_UpperLimit],
                    System.Globalization.NumberFormatInfo.InvariantInfo);
                return result > 3.4E+38 ? 3.4E+38 : result;
            }
        }
    }
}
