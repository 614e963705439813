/*
 * Holds a single format-string parameter at position 0 of Params and returns it as stored text,
 * without checking or converting it.
 */
using System.Collections.Generic;

namespace ASAP2Lib.Sections
{
    public class T_FORMAT : SectionBase
    {
        public enum Fields : int
        {
            F_FormatString = 0,
        }

        public T_FORMAT(KeyWords.Value v, List<string> items)
            : base(v, items)
        {
            ProcessParams<Fields>();
        }

        //----------------------------------------------
        //
        //  ACCESSORS
        //
        //----------------------------------------------
        public string P_FormatString
        {
            get
            {
                return Params[(int)Fields.F_FormatString];
            }
        }
    }
}
