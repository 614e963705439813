using System;
using System.Collections.Generic;

namespace ASAP2Lib.Sections
{
    public class T_ECU_ADDRESS_EXTENSION : SectionBase
    {
        public enum Fields : int
        {
            F_Extension = 0,
        }

        public T_ECU_ADDRESS_EXTENSION(KeyWords.Value v, List<string> items)
            : base(v, items)
        {
            ProcessParams<Fields>();
        }


        //----------------------------------------------
        //
        //  ACCESSORS
        //
        //----------------------------------------------
        public Int16 P_Extension
        {
            get
            {
                // A value with a "0x" prefix has the prefix dropped and the rest read as hex;
                // any other value is read as decimal. Example: "0x10" gives 16.
                string s = Params[(int)Fields.F_Extension];
                if (s.StartsWith(Common.HEX_PREFIX, StringComparison.OrdinalIgnoreCase))
                    return Convert.ToInt16(s.Remove(0, 2), 16);
                return Convert.ToInt16(s, 10);
            }
        }
    }
}
