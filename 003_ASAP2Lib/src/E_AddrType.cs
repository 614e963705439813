/*
 * Converts address-type enum values to and from their text form through the Common helpers,
 * passing along the "T_" prefix that every member name carries.
 */
using ASAP2Lib.Sections;

namespace ASAP2Lib
{
    public class E_AddrType
    {
        
        public enum Values
        {
            T_PBYTE,
            T_PWORD,
            T_PLONG,
            T_DIRECT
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
