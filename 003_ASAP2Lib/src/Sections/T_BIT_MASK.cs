using System;
using System.Collections.Generic;
using ASAP2Lib;

/*
/begin BIT_MASK 
    <mask>                      32 bit masking constant
  /end BIT_MASK 
*/
namespace ASAP2Lib.Sections
{
    public class T_BIT_MASK : SectionBase
    {
        public enum Fields { F_Mask };
        public T_BIT_MASK(KeyWords.Value v, List<string> items)
            : base(v, items)
        {
            ProcessParams<Fields>();
        }

        /* TypedParams */
        public UInt32 P_Mask                // 32 bit masking constant
        {
            get
            {
                // A "0x" prefix is dropped and the rest read as hex, e.g. "0x00FF" gives 255; any
                // other value is read as decimal.
                string s = Params[(int)Fields.F_Mask];
                if (s.StartsWith(Common.HEX_PREFIX, StringComparison.OrdinalIgnoreCase))
                    return Convert.ToUInt32(s.Remove(0, 2), 16);
                return Convert.ToUInt32(s, 10);
            }
        }
    }
}
