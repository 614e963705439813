/*
 * Converts axis-points type enum values to and from their text form through the Common helpers,
 * which receive the "T_" prefix shared by every member name.
 */
using ASAP2Lib.Sections;

namespace ASAP2Lib
{
    public class E_AxisPointsType
    {
        
        public enum Values
        {
            T_CURVE_AXIS,
            T_COM_AXIS,
            T_FIX_AXIS,
            T_RES_AXIS,
            T_STD_AXIS
        }
        private const string _prefix = "T_";

        public static string ToString(Values k)
        {
            return Common.EnumValueToString<Values>(k, _prefix);
        }

        public static Values ToValue(string s)
        {
            return Common.StringToEnumValue<Values>(s, _prefix);
        }
    }

}
