/*
 * Resolves the listed identifiers to the module's groups in InitComponents, storing matches in
 * O_Groups sorted by name; unknown names are skipped and repeated ones make SortedDictionary.Add
 * throw.
 */
using System.Collections.Generic;

namespace ASAP2Lib.Sections
{
    public class T_SUB_GROUP : SectionBase
    {
        public SortedDictionary<string, T_GROUP> O_Groups =
            new SortedDictionary<string, T_GROUP>();

        public T_SUB_GROUP(KeyWords.Value v, List<string> items) :
            base(v, items)
        { }

        public List<string> Get_Identifiers() { return _unprocessed_items; }

        public void InitComponents(T_MODULE m)
        {
            var identifiers = Get_Identifiers();
            foreach (var id in identifiers)
            {
                if (!m.DictGroup.TryGetValue(id, out var o))
                {
                    continue;
                }
                O_Groups.Add(id, o);
            }
        }

    };
}
