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
                // Expects a two-character prefix before the hex digits, e.g. "0x00FF" gives 255.
                return Convert.ToUInt32(Params[(int)Fields.F_Mask].Remove(0, 2), 16);
            }
        }
    }
}
