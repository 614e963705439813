/*
 * Section that adds no members, passing keyword and items to SectionBase.
 */
using System.Collections.Generic;


namespace ASAP2Lib.Sections
{
    public class T_ROOT : SectionBase
    {
        public T_ROOT(KeyWords.Value v, List<string> items) :
            base(v, items) { }
    };
}
