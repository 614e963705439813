/*
 * Converts the byte, word and long data-size enum values to and from text through Common, passing
 * the "T_" prefix that every member begins with.
 */
using ASAP2Lib.Sections;

namespace ASAP2Lib
{
    public class E_DataSize
    {
        
        public enum Values
        {
            T_BYTE,
            T_WORD,
            T_LONG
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
