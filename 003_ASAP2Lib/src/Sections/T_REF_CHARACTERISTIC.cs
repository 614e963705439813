/*
 * Holds a list of identifiers and, once InitComponents is given the module, resolves them against
 * its characteristic and axis-point dictionaries into two maps sorted by identifier.
 */
using System.Collections.Generic;

namespace ASAP2Lib.Sections
{
    public class T_REF_CHARACTERISTIC : SectionBase
    {
        public SortedDictionary<string, T_CHARACTERISTIC> O_Adjustables =
            new SortedDictionary<string, T_CHARACTERISTIC>();
        public SortedDictionary<string, T_AXIS_PTS> O_AxesPoints =
            new SortedDictionary<string, T_AXIS_PTS>();

        public T_REF_CHARACTERISTIC(KeyWords.Value v, List<string> items) :
            base(v, items)
        { }

        public List<string> Get_Identifiers() { return _unprocessed_items; }

        public void InitComponents(T_MODULE m)
        {
            var identifiers = Get_Identifiers();
            // Identifiers absent from the module are skipped; a repeated identifier, or a second
            // InitComponents call, makes Add throw on the existing key.
            foreach (var id in identifiers)
            {
                if (!m.DictCharacteristic.TryGetValue(id,
                        out var characteristic_obj))
                {
                    continue;
                }

                O_Adjustables.Add(id, characteristic_obj);
            }
            // A second pass over the same list, so an identifier found in both module dictionaries
            // lands in both maps.
            foreach (var id in identifiers)
            {
                if (!m.DictAxisPoints.TryGetValue(id, out var axispts_obj))
                {
                    continue;
                }

                O_AxesPoints.Add(id, axispts_obj);
            }

        }
    };
}
