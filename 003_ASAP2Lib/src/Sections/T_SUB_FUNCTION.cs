/*
 * Turns its raw identifier items into references to the module's functions once InitComponents
 * runs, keyed and ordered by name; names not found are dropped, and a duplicate name makes Add
 * throw.
 */
using System.Collections.Generic;


namespace ASAP2Lib.Sections
{
    public class T_SUB_FUNCTION : SectionBase
    {
        public SortedDictionary<string, T_FUNCTION> O_Functions =
            new SortedDictionary<string, T_FUNCTION>();

        public T_SUB_FUNCTION(KeyWords.Value v, List<string> items) :
            base(v, items)
        { }

        public List<string> Get_Identifiers() { return _unprocessed_items; }

        public void InitComponents(T_MODULE m)
        {
            var identifiers = Get_Identifiers();
            foreach (var id in identifiers)
            {
                if (!m.DictFunction.TryGetValue(id, out var o))
                {
                    continue;
                }
                O_Functions.Add(id, o);
            }
        }
    };
}
