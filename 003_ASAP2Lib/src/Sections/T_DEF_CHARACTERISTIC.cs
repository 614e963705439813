/*
 * Collects a list of identifiers and, once the module is known, files them into the characteristic
 * and axis-point sections they name. No ProcessParams call is made here, and Get_Identifiers hands
 * out the inherited _unprocessed_items list itself. InitComponents must run after the module's
 * DictCharacteristic and DictAxisPoints are filled.
 */
using System.Collections.Generic;

namespace ASAP2Lib.Sections
{
    public class T_DEF_CHARACTERISTIC : SectionBase
    {
        public SortedDictionary<string, T_CHARACTERISTIC> O_Adjustables = new SortedDictionary<string, T_CHARACTERISTIC>();
        public SortedDictionary<string, T_AXIS_PTS> O_AxesPoints = new SortedDictionary<string, T_AXIS_PTS>();

        public T_DEF_CHARACTERISTIC(KeyWords.Value v, List<string> items)
            : base(v, items)
        {
        }

        public List<string> Get_Identifiers()
        {
            // Returns the live list rather than a copy, so changes made by a caller show up in
            // this section.
            return _unprocessed_items;
        }


        //----------------------------------------------
        //
        //  INTERFACE FUNCS
        //
        //----------------------------------------------
        public void InitComponents(T_MODULE m)
        {
            List<string> identifiers = Get_Identifiers();


            // Names found in neither dictionary are skipped without error, and a name found in
            // both ends up in both maps.
            foreach (string ident in identifiers)
            {
                T_CHARACTERISTIC section_characteristic;
                if (m.DictCharacteristic.TryGetValue(ident, out section_characteristic))
                {    // It's characteristic blocks
                    // SortedDictionary.Add throws ArgumentException if an identifier appears twice
                    // in the list, and a second call to InitComponents does the same.
                    O_Adjustables.Add(ident, section_characteristic);
                }
            }

            foreach (string ident in identifiers)
            {
                T_AXIS_PTS section_axespoints;
                if (m.DictAxisPoints.TryGetValue(ident, out section_axespoints))
                {    // It's axes-points blocks
                    O_AxesPoints.Add(ident, section_axespoints);
                }
            }
        }
    }
}
