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
                // The first two characters are always dropped and the rest is read as hex, so a
                // two-character prefix is required. Example: "0x10" gives 16.
                return Convert.ToInt16(Params[(int)Fields.F_Extension].Remove(0, 2), 16);
            }
        }
    }
}
