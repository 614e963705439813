/*
 * Wraps one FUNCTION section, exposing its name and long identifier from the parsed parameters.
 * Once InitComponents is called with the owning module, it also collects the measurement and
 * characteristic objects that its reference sub-sections name. InitComponents asks each optional
 * child section to resolve itself against the module, then copies the child's results into two
 * sorted lookups keyed by name. Those lookups stay empty until it runs.
 */
using ASAP2Lib.Sections;
using System.Collections.Generic;

namespace ASAP2Lib.Sections
{
    public class T_FUNCTION : SectionBase
    {
        public enum Fields
        {
            F_Name,
            F_LongIdentifier
        }

        /// <summary>
        /// The getters below index Params by each field's enum position, so the order of Fields
        /// must match the order in which the parsed values are stored.
        /// </summary>
        public T_FUNCTION(KeyWords.Value v, List<string> items)
            : base(v, items)
        {
            ProcessParams<Fields>();
        }

        public string P_Name { get { return Params[(int)Fields.F_Name]; } }
        public string P_LongIdentifier { get { return Params[(int)Fields.F_LongIdentifier]; } }

        public T_FUNCTION_VERSION GetParam_FUNCTION_VERSION() { return GetParam<T_FUNCTION_VERSION>(); }
        public T_DEF_CHARACTERISTIC GetParam_DEF_CHARACTERISTIC() { return GetParam<T_DEF_CHARACTERISTIC>(); }
        public T_IN_MEASUREMENT GetParam_IN_MEASUREMENT() { return GetParam<T_IN_MEASUREMENT>(); }
        public T_LOC_MEASUREMENT GetParam_LOC_MEASUREMENT() { return GetParam<T_LOC_MEASUREMENT>(); }
        public T_OUT_MEASUREMENT GetParam_OUT_MEASUREMENT() { return GetParam<T_OUT_MEASUREMENT>(); }
        public T_REF_CHARACTERISTIC GetParam_REF_CHARACTERISTIC() { return GetParam<T_REF_CHARACTERISTIC>(); }
        public T_SUB_FUNCTION GetParam_SUB_FUNCTION() { return GetParam<T_SUB_FUNCTION>(); }

        /// <summary>
        /// Only InitComponents fills this: the input, local and output measurements are merged into
        /// this one lookup keyed by name.
        /// </summary>
        public SortedDictionary<string, T_MEASUREMENT> O_Measurements = new SortedDictionary<string, T_MEASUREMENT>();
        public SortedDictionary<string, T_CHARACTERISTIC> O_Adjustables = new SortedDictionary<string, T_CHARACTERISTIC>();

        /// <summary>
        /// Each child getter may return null when that section is absent. Each present child is
        /// resolved first and merged only afterwards, because its own lookup is empty until its
        /// InitComponents has run. SUB_FUNCTION is resolved, but nothing from it is merged here.
        /// </summary>
        public void InitComponents(T_MODULE m) 
        {
            T_DEF_CHARACTERISTIC def_characteristic = this.GetParam_DEF_CHARACTERISTIC();
            if (def_characteristic != null) 
            {
                def_characteristic.InitComponents(m);
                O_Adjustables.AddRange(def_characteristic.O_Adjustables);                
            }
            T_IN_MEASUREMENT in_measurement = this.GetParam_IN_MEASUREMENT();
            if (in_measurement != null)
            {
                in_measurement.InitComponents(m);
                O_Measurements.AddRange(in_measurement.O_Measurements);
            }
            T_LOC_MEASUREMENT loc_measurement = this.GetParam_LOC_MEASUREMENT();
            if (loc_measurement != null)
            {
                loc_measurement.InitComponents(m);
                O_Measurements.AddRange(loc_measurement.O_Measurements);
            }
            T_OUT_MEASUREMENT out_measurement = this.GetParam_OUT_MEASUREMENT();
            if (out_measurement != null)
            {
                out_measurement.InitComponents(m);
                O_Measurements.AddRange(out_measurement.O_Measurements);
            }
            T_REF_CHARACTERISTIC ref_characteristic = this.GetParam_REF_CHARACTERISTIC();
            if (ref_characteristic != null)
            {
                ref_characteristic.InitComponents(m);
                O_Adjustables.AddRange(ref_characteristic.O_Adjustables);
            }
            T_SUB_FUNCTION sub_function = this.GetParam_SUB_FUNCTION();

            if (sub_function != null) sub_function.InitComponents(m);
        }
    }
}
