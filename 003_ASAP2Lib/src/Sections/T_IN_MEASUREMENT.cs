/*
 * Turns the measurement names listed in an IN_MEASUREMENT section into a name-keyed lookup of
 * measurement objects from the module, filled once InitComponents runs.
 */
using System.Collections.Generic;

namespace ASAP2Lib.Sections
{
    public class T_IN_MEASUREMENT : SectionBase
    {
        public T_IN_MEASUREMENT(KeyWords.Value v, List<string> items)
            : base(v, items)
        {

        }
        public List<string> Get_Identifiers() { return _unprocessed_items; }

        public SortedDictionary<string, T_MEASUREMENT> O_Measurements = new SortedDictionary<string, T_MEASUREMENT>();

        /// <summary>
        /// Unknown names are skipped. SortedDictionary.Add throws on a name listed twice, or on
        /// every already-added name if this runs a second time.
        /// </summary>
        public void InitComponents(T_MODULE m)
        {
            foreach (string identifier in Get_Identifiers())
            {
                T_MEASUREMENT measurement;
                if (m.DictMeasurement.TryGetValue(identifier, out measurement))
                {
                    O_Measurements.Add(identifier, measurement);
                }
            }
        }
    }
}
