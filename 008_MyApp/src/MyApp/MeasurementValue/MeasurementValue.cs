/*
 * Models named measurement quantities with the same shape as the calibration items: a name, string
 * physical values and a unit. The collection keeps items unique by name, because Equals and
 * CompareTo use only Name. As a result, Add merges duplicates and SortByName orders items by name.
 * ToString renders one item per line, and multi-value items span several lines. This collection
 * has no lookup or removal by name.
 */
using System;
using System.Xml.Serialization;
using System.Collections.ObjectModel;
using System.Collections.Generic;
using System.Text;

namespace MyApp.MeasurementValue
{
    public class MeasurementValueItem : IEquatable<MeasurementValueItem>, IComparable<MeasurementValueItem>
    {
        private string _name;
        private string[] _phys_values;
        private string _unit;

        #region PROPERTIES
        /// <summary>
        /// 計測量の名前
        /// </summary>
        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }

        /// <summary>
        /// 物理値
        /// </summary>
        public string[] PhysValues
        {
            get { return _phys_values; }
            set { _phys_values = value; }
        }

        /// <summary>
        /// 単位
        /// </summary>
        public string Unit
        {
            get { return _unit; }
            set { _unit = value; }
        }
        #endregion

        #region PUBLIC_METHODS
        public MeasurementValueItem()
        { }

        public MeasurementValueItem(string name, string phys_value, string unit)
        {
            Name = name;
            // A single value becomes a one-element array so ToString and HasPhysValues can index
            // it like the multi-value form.
            PhysValues = new string[] { phys_value };
            Unit = unit;
        }

        public MeasurementValueItem(string name, string[] phys_values, string unit)
        {
            Name = name;
            PhysValues = phys_values;
            Unit = unit;
        }

        /// <summary>
        /// テキスト表示用
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            // One value renders as "Name [Unit]:value", e.g. "Speed [km/h]:40", trimmed at both
            // ends.
            if (PhysValues.Length == 1)
            {
                return (Name + UnitText() + ":" + PhysValues[0]).Trim();
            }
            else
            {
                // Several values are joined with CRLF after the colon, so only the first value
                // shares the label's line.
                string s = Name + UnitText() + ":";
                for (int i = 0; i < PhysValues.Length; i++)
                {
                    if (i > 0)
                    {
                        s += "\r\n";
                    }
                    s += PhysValues[i];
                }
                
                return s.Trim();
            }
        }

        /// <summary>
        /// 単位表示用
        /// </summary>
        /// <returns></returns>
        public string UnitText()
        {
            // Only the exact empty string omits the bracket suffix.
            if(Unit == "")
            {
                return "";
            }
            else
            {
                return " [" + Unit + "]";
            }
        }
        #endregion

        #region IEquatable<MeasurementValueItem> メンバ

        public int CompareTo(MeasurementValueItem other)
        {
            // Name-only ordering; SortByName on the collection relies on it.
            return Name.CompareTo(other.Name);
        }

        public bool Equals(MeasurementValueItem other)
        {
            // Name-only equality; IndexOf in Add uses it to detect an existing quantity.
            return Name == other.Name;
        }

        /// <summary>
        /// 物理値をもつか
        /// </summary>
        /// <returns></returns>
        public bool HasPhysValues()
        {
            // True when at least one value is not null, empty or whitespace; false for an empty
            // array.
            for (int i = 0; i < PhysValues.Length; i++)
            {
                if (!string.IsNullOrWhiteSpace(PhysValues[i]))
                {
                    return true;
                }
            }
            return false;
        }
        #endregion
    }



    /// <summary>
    /// 計測量のコレクションクラス
    /// </summary>
    [Serializable]
    public class MeasurementValueItemCollection : Collection<MeasurementValueItem>
    {
        #region CONSTRUCTOR
        public MeasurementValueItemCollection()
        {
        }
        #endregion

        #region PUBLIC_METHODS
        /// <summary>
        /// 名前でソート
        /// </summary>
        public void SortByName()
        {
            ((List<MeasurementValueItem>)Items).Sort();
        }

        /// <summary>
        /// 追加
        /// </summary>
        /// <param name="item"></param>
        public void Add(MeasurementValueItem item)
        {
            // A match by name replaces only the stored item's PhysValues and keeps its Unit. This
            // Add hides the base method, so the merge happens only through this type.
            int index = IndexOf(item);
            if (index == -1)
            {
                base.Add(item);
            }
            else
            {
                Items[index].PhysValues = item.PhysValues;
            }
        }

        /// <summary>
        /// 複数をまとめて追加
        /// </summary>
        /// <param name="c"></param>
        public void AddRange(MeasurementValueItemCollection c)
        {
            for (int i = 0; i < c.Count; i++)
            {
                // Items pass through the merging Add, so a later duplicate name overwrites earlier
                // values.
                Add(c.Items[i]);
            }
        }

        /// <summary>
        /// テキスト表示用
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            StringBuilder sb = new StringBuilder();
            for (int i = 0; i < Count; i++)
            {
                // Each item's text ends with a newline, the final one included.
                sb.AppendLine(Items[i].ToString());
            }
            return sb.ToString();
        }
        #endregion
    }
}
