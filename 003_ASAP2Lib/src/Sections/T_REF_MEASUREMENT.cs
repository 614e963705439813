/*
 * Resolves its identifier list against the module's measurement dictionary into a map sorted by
 * identifier, skipping unknown names; Add throws on a repeated identifier or when InitComponents
 * runs twice.
 */
using System.Collections.Generic;


namespace ASAP2Lib.Sections
{
    public class T_REF_MEASUREMENT : SectionBase
    {
        public SortedDictionary<string, T_MEASUREMENT> O_Measurements =
            new SortedDictionary<string, T_MEASUREMENT>();

        public T_REF_MEASUREMENT(KeyWords.Value v, List<string> items) :
            base(v, items)
        { }

        public List<string> Get_Identifiers() { return _unprocessed_items; }

        public void InitComponents(T_MODULE m)
        {
            var identifiers = Get_Identifiers();
            foreach (var id in identifiers)
            {
                if (!m.DictMeasurement.TryGetValue(id, out var o))
                {
                    continue;
                }

                O_Measurements.Add(id, o);
            }
        }
    };
}
