/*
 * Converts the absolute or difference deposit-type enum to and from text through the Common
 * helpers, passing the shared "T_" member prefix.
 */
using ASAP2Lib.Sections;

namespace ASAP2Lib
{
    public class E_DepositType
    {
        
        public enum Values
        {
            T_ABSOLUTE,
            T_DIFFERENCE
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
