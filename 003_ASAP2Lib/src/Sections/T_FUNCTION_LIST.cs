/*
 * Resolves the function names listed in a FUNCTION_LIST section into T_FUNCTION objects taken from
 * the module's function lookup, keeping the list order.
 */
using System.Collections.Generic;

namespace ASAP2Lib.Sections
{
    public class T_FUNCTION_LIST : SectionBase
    {
        public T_FUNCTION_LIST(KeyWords.Value v, List<string> items)
            : base(v, items)
        {

        }
        public List<string> Get_Identifiers() { return _unprocessed_items; }

        public List<T_FUNCTION> O_Functions = new List<T_FUNCTION>(); 

        /// <summary>
        /// Names missing from DictFunction are skipped silently, and a second call appends the same
        /// functions again.
        /// </summary>
        public void InitComponents(T_MODULE m)
        {
            foreach (string s in Get_Identifiers())
            {
                T_FUNCTION o;
                if (m.DictFunction.TryGetValue(s, out o))
                {
                    O_Functions.Add(o);
                }
            }
        }
    }
}
