/*
 * Wraps a section with a single parameter, a display string, returned as stored text from position
 * 0 of Params with no parsing or conversion.
 */
using System.Collections.Generic;

namespace ASAP2Lib.Sections
{
    public class T_DEFAULT_VALUE : SectionBase
    {
        public enum Fields : int
        {
            F_DisplayString = 0,
        }

        public T_DEFAULT_VALUE(KeyWords.Value v, List<string> items)
            : base(v, items)
        {
            ProcessParams<Fields>();
        }


        //----------------------------------------------
        //
        //  ACCESSORS
        //
        //----------------------------------------------
        public string P_DisplayString
        {
            get
            {
                return Params[(int)Fields.F_DisplayString];
            }
        }
    }
}
