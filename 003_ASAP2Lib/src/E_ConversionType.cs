/*
 * Converts conversion-type enum values to and from text through the Common helpers; both calls are
 * given the "T_" prefix shared by all seven member names.
 */
using ASAP2Lib.Sections;

namespace ASAP2Lib
{
    public class E_ConversionType
    {
        
        public enum Values
        {
            T_IDENTICAL,
            T_FORM,
            T_LINEAR,
            T_RAT_FUNC,
            T_TAB_INTP,
            T_TAB_NOINTP,
            T_TAB_VERB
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
