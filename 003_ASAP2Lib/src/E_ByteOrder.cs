/*
 * Converts byte-order enum values to and from text through the Common helpers, passing along the
 * "T_" prefix that all four member names carry.
 */
using ASAP2Lib.Sections;

namespace ASAP2Lib
{
    public class E_ByteOrder
    {
        
        public enum Values
        {
            T_LITTLE_ENDIAN,
            T_BIG_ENDIAN,
            T_MSB_LAST,
            T_MSB_FIRST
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
