/*
 * Holds named calibration parameters and a collection of them. Each parameter has one or more
 * physical values stored as strings, plus a unit. An item's identity is its name alone: Equals and
 * CompareTo look only at Name. So the collection's Add, IndexOf and SortByName all treat two items
 * with the same name as the same parameter. Adding an existing name overwrites the stored item's
 * values in place.
 */
using System;
using System.Xml.Serialization;
using System.Collections.ObjectModel;
using System.Collections.Generic;
using System.Text;

namespace MyApp.Calibration2
{
    /// <summary>
    /// キャリブレーションのアイテムクラス
    /// </summary>
    public class CalibrationItem : IEquatable<CalibrationItem>, IComparable<CalibrationItem>
    {
        private string _name;
        private string[] _phys_values;
        private string _unit;

        #region PROPERTIES
        /// <summary>
        /// パラメータの名前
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
        public CalibrationItem()
        { }

        public CalibrationItem(string name, string phys_value, string unit)
        {
            Name = name;
            // Wraps the single value in a one-element array, so this overload yields the same
            // shape as the multi-value constructor.
            PhysValues = new string[] { phys_value };
            Unit = unit;
        }

        public CalibrationItem(string name, string[] phys_values, string unit)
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
            // With one value the text is "Name [Unit]:value". For example, Name "Gain", Unit "dB"
            // and value "1.5" give "Gain [dB]:1.5". Trim removes whitespace left at either end.
            if (PhysValues.Length == 1)
            {
                return (Name + UnitText() + ":" + PhysValues[0]).Trim();
            }
            else
            {
                // With several values, they follow the colon separated by CRLF, so {"1.5","2.0"}
                // puts "2.0" on a second line. An empty array leaves only the label and colon.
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
            // Only an exactly empty unit drops the suffix; any other unit is wrapped as " [unit]".
            if (Unit == "")
            {
                return "";
            }
            else
            {
                return " [" + Unit + "]";
            }
        }
        #endregion

        #region IEquatable<CalibrationItem> メンバ

        public int CompareTo(CalibrationItem other)
        {
            // Orders items by string.CompareTo on their names, which is culture-sensitive;
            // SortByName sorts through this.
            return Name.CompareTo(other.Name);
        }

        public bool Equals(CalibrationItem other)
        {
            // Values and unit are ignored here. Collection.IndexOf finds items through this
            // method, which is how Add spots an existing parameter.
            return Name == other.Name;
        }

        /// <summary>
        /// 物理値をもつか
        /// </summary>
        /// <returns></returns>
        public bool HasPhysValues()
        {
            // Returns true at the first element that is not null, empty or whitespace. An empty
            // array, or one holding only blanks, returns false.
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
    /// キャリブレーションのコレクションクラス
    /// </summary>
    [Serializable]
    public class CalibrationItemCollection : Collection<CalibrationItem>
    {
        #region CONSTRUCTOR
        public CalibrationItemCollection()
        {
        }
        #endregion

        #region PUBLIC_METHODS
        /// <summary>
        /// 名前でソート
        /// </summary>
        public void SortByName()
        {
            ((List<CalibrationItem>)Items).Sort();
        }

        /// <summary>
        /// 名前を指定して探す
        /// </summary>
        /// <param name="name"></param>
        /// <returns></returns>
        public CalibrationItem FindByName(string name)
        {
            foreach (CalibrationItem item in this)
            {
                if (item.Name == name)
                {
                    return item;
                }
            }
            return null;
        }

        /// <summary>
        /// 名前を指定して削除
        /// </summary>
        /// <param name="name"></param>
        public void RemoveByName(string name)
        {
            for (int i = 0; i < Count; i++)
            {
                if (base[i].Name == name)
                {
                    // The post-decrement steps i back after RemoveAt shifts later items down, so
                    // the element now at that index is checked too and every item with the name is
                    // removed.
                    RemoveAt(i--);
                }
            }
        }

        /// <summary>
        /// 追加
        /// </summary>
        /// <param name="item"></param>
        public void Add(CalibrationItem item)
        {
            // Because IndexOf matches by name, a same-named item is not appended. Only its
            // PhysValues are copied onto the stored item, which keeps its own Unit. This method
            // hides the base Add rather than overriding it, so the merge applies only when it is
            // called through this type.
            int index = IndexOf(item);
            if(index == -1)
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
        public void AddRange(CalibrationItemCollection c)
        {
            for (int i = 0; i < c.Count; i++)
            {
                // Each item goes through the merging Add, so duplicate names collapse and the
                // later item's values win.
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
                // AppendLine ends every item with a newline, including the last one.
                sb.AppendLine(Items[i].ToString());
            }
            return sb.ToString();
        }
        #endregion
    }
}
