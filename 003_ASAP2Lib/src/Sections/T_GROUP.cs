/*
 * Wraps one GROUP section: its name, its long identifier, whether a ROOT child is present, and the
 * optional child lists it refers to. InitComponents resolves those children against the module.
 * Characteristics and measurements are copied into this group's own sorted lookups, while
 * function-list and sub-group results stay on the child objects.
 */
using ASAP2Lib.Sections;
using System;
using System.Collections.Generic;

namespace ASAP2Lib.Sections
{
    public class T_GROUP : SectionBase
    {
        public enum Fields
        {
            F_GroupName,
            F_GroupLongIdentifier
        }        

        public T_GROUP(KeyWords.Value v, List<string> items)
            : base(v, items)
        {
            ProcessParams<Fields>();
        }

        public string P_GroupName { get { return Params[(int)Fields.F_GroupName]; } }
        public string P_GroupLongIdentifier { get { return Params[(int)Fields.F_GroupLongIdentifier]; } }

        /// <summary>
        /// True when GetParam_ROOT returns any object, false when it returns null.
        /// </summary>
        public bool IsRoot()
        {
            if (GetParam_ROOT() != null) return true;
            else return false;
        }
        public T_ROOT GetParam_ROOT() { return GetParam<T_ROOT>(); }
        public T_FUNCTION_LIST GetParam_FUNCTION_LIST() { return GetParam<T_FUNCTION_LIST>(); }
        public T_REF_CHARACTERISTIC GetParam_REF_CHARACTERISTIC() { return GetParam<T_REF_CHARACTERISTIC>(); }
        public T_REF_MEASUREMENT GetParam_REF_MEASUREMENT() { return GetParam<T_REF_MEASUREMENT>(); }
        public T_SUB_GROUP GetParam_SUB_GROUP() { return GetParam<T_SUB_GROUP>(); }

        public SortedDictionary<string, T_MEASUREMENT> O_Measurements = new SortedDictionary<string, T_MEASUREMENT>();
        public SortedDictionary<string, T_CHARACTERISTIC> O_Adjustables = new SortedDictionary<string, T_CHARACTERISTIC>();

        /// <summary>
        /// Each step sits in its own try block, so an absent child skips only that step, because a
        /// null getter result makes the call on it throw. Any other failure also skips only its own
        /// step. If a step fails after partial work, whatever it had already added stays in place.
        /// </summary>
        public void InitComponents(T_MODULE m)
        {
            try
            {
                T_FUNCTION_LIST o = this.GetParam_FUNCTION_LIST();
                o.InitComponents(m);
            }
            catch (Exception) { }

            try
            {
                T_REF_CHARACTERISTIC o = this.GetParam_REF_CHARACTERISTIC(); o.InitComponents(m);
                O_Adjustables.AddRange(o.O_Adjustables);
            }
            catch (Exception) { }
            
            try
            {
                T_REF_MEASUREMENT o = this.GetParam_REF_MEASUREMENT(); o.InitComponents(m);
                O_Measurements.AddRange(o.O_Measurements);
            }
            catch (Exception) { }

            try
            {
                T_SUB_GROUP o = this.GetParam_SUB_GROUP(); o.InitComponents(m);
            }
            catch (Exception) { }
        }
    }
}
