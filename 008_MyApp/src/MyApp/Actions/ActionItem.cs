using System;
using Newtonsoft.Json;

namespace MyApp.Actions
{
    [Serializable]
    public class ActionItem : IEquatable<ActionItem>, IComparable<ActionItem>
    {
        [JsonProperty(Order = -3, PropertyName = "name")]
        public string Name { get; set; }
        [JsonProperty(Order = -2, PropertyName = "default")]
        public string DefaulValue { get; set; }
        // ************************
        [JsonProperty(Order = -1, PropertyName = "values")]
        public DepValueCollection DepValues = new DepValueCollection();
        [JsonProperty(Order = 0, PropertyName = "triggers")]
        public TriggerValueCollection TriggerValues = new TriggerValueCollection();
        // ************************
        public bool HasTriggers()
        {
            // A JSON null for "triggers" replaces the initialized collection, so null counts as
            // having no triggers.
            return TriggerValues == null ? false : TriggerValues.Count > 0;
        }
        public string[] DefaultValueToArray()
        {
            return Document.ValueToStringArray(DefaulValue);
        }
        // ************************
        public int CompareTo(ActionItem other)
        {
            // string.CompareTo is culture-sensitive, and SortByName orders items with it. Equality
            // and ordering look at Name only, so two items with the same name count as equal even
            // if their values differ.
            return Name.CompareTo(other.Name);
        }
        public bool Equals(ActionItem other)
        {
            return (Name == other.Name);
        }
    }
    [Serializable]
    public class DepItemCollection : System.Collections.ObjectModel.Collection<DepItem>
    {
    }
    /// <summary>
    /// A ModItem with an extra load value. It is serialized as "load_value", ahead of the inherited
    /// fields.
    /// </summary>
    [Serializable]
    public class DepItem : ModItem
    {
        private string _load_value = "";
        [JsonProperty(Order = -2, PropertyName = "load_value")]
        public string LoadValue
        {
            get
            {
                // The stored value is kept as given. Reads return "" for null or empty, and
                // otherwise return it trimmed, so "  " reads back as "".
                return string.IsNullOrEmpty(_load_value) ? "" : _load_value.Trim();
            }
            set
            {
                _load_value = value;
            }
        }
        // ************************
        public string[] LoadValueToArray()
        {
            // Returns null rather than an empty array when there is no load value, so callers must
            // check for null.
            return string.IsNullOrEmpty(LoadValue) ? null : Document.ValueToStringArray(LoadValue);
        }
        // ************************
        public DepItem() { }
        public DepItem(ModItem o)
            : base()
        {
            // Copies the ModItem properties from o onto this item. LoadValue is cleared
            // afterwards, so the new item starts without a load value even when o is itself a
            // DepItem.
            Reflection.CopyProperties(o, this, null);
            LoadValue = "";
        }
    }
    [Serializable]
    public class TriggerValueCollection : System.Collections.ObjectModel.Collection<TriggerValue>
    {
        // ************************
        public bool ContainsAsterisk()
        {
            // The following check ensures that an asterisk value will be interpreted as a special case.
            // An asterisk can be added to the triggers collection for every Action item in order to have a universal Trigger.
            // The universal trigger is used in cases where no other value can be found that is appropriate for the selected option for the action item
            for (int i = 0; i < this.Count; i++)
            {
                // The value is trimmed before comparing, so " * " also counts as the universal
                // trigger here.
                if (this[i].Value.Trim() == TriggerValue.ASTERISCK_VALUE)
                {
                    return true;
                }
            }
            return false;
        }
        /// <summary>
        /// Only the first line of each trigger value is compared, and it must equal phys exactly.
        /// For example, the value "3\nx" matches phys "3". The first exact match wins and stops the
        /// scan. Without a match, the last "*" trigger seen is returned. The result is null when
        /// there is neither.
        /// </summary>
        public TriggerValue FindByPhys(string phys)
        {
            // The following check is used with Actions that involve an option dropdown 
            // It is possible that the option the user selects may have more Values than triggers
            // Because of this, the following method will find the best trigger for the selected option's value
            TriggerValue ret = null;
            TriggerValue defaults = null;
            foreach (TriggerValue tv in this)
            {
                string[] s = tv.ValueToStringArray();
                if (s[0] == phys)
                {
                    ret = tv;
                    break;
                }
                if (s[0] == TriggerValue.ASTERISCK_VALUE)
                {
                    defaults = tv;
                }
            }
            // See if we found a perfect value match
            if (ret == null)
            {
                // No luck, is there a default trigger provided using the asterisk?
                if (defaults != null)
                {
                    // We are good, just return the default trigger value
                    ret = defaults;
                }
            }
            return ret;
        }
    }
    [Serializable]
    public class TriggerValue
    {
        /// <summary>
        /// ContainsAsterisk compares this against the whole trimmed value, while FindByPhys
        /// compares it against the untrimmed first line.
        /// </summary>
        public const string ASTERISCK_VALUE = "*";
        // *************************
        [JsonProperty(Order = -4, PropertyName = "value")]
        public string Value { get; set; }
        [JsonProperty(Order = -3, PropertyName = "reset_value")]
        public string ResetValue { get; set; }
        // ************************
        [JsonProperty(Order = -2, PropertyName = "reload_params")]
        public ReloadParamCollection ReloadParams = new ReloadParamCollection();
        [JsonProperty(Order = -1, PropertyName = "mod_items")]
        public ModItemCollection ModItems = new ModItemCollection();
        [JsonProperty(Order = 0, PropertyName = "mod_windows")]
        public ModWindowCollection ModWindows = new ModWindowCollection();
        // ************************
        public string[] ValueToStringArray()
        {
            return Document.ValueToStringArray(Value);
        }
    }
    [Serializable]
    public class ReloadParamCollection : System.Collections.ObjectModel.Collection<ReloadParam>
    {
    }
    [Serializable]
    public class ReloadParam
    {
        [JsonProperty(PropertyName = "name")]
        public string Name { get; set; }
    }
    [Serializable]
    public class ModItemCollection : System.Collections.ObjectModel.Collection<ModItem>
    {
    }
    [Serializable]
    public class ModItem : MyApp.Actions.IModItem
    {
        [JsonProperty(Order = -3, PropertyName = "name")]
        public string Name { get; set; }
        [JsonProperty(Order = -2, PropertyName = "visible")]
        public bool Visible { get; set; }
        [JsonProperty(Order = 0, PropertyName = "enabled")]
        public bool Enabled { get; set; }
    }
    [Serializable]
    public class ModWindowCollection : System.Collections.ObjectModel.Collection<ModWindow>
    {
    }
    [Serializable]
    public class ModWindow
    {
        [JsonProperty(Order = -3, PropertyName = "title")]
        public string Title { get; set; }
        [JsonProperty(Order = -2, PropertyName = "visible")]
        public bool Visible { get; set; }
    }
    [Serializable]
    public class DepValueCollection : System.Collections.ObjectModel.Collection<DepValue>
    {
        // ************************
        public bool ContainsAsterisk()
        {
            // The following check ensures that an asterisk value will be interpreted as a special case.
            // An asterisk can be added to the Values collection for every Action region or option item in order to have a universal Value.
            // The universal value is used in cases where no other value can be found that is appropriate for the selected option for the action item.
            // This is not equal to the "default" entry, which is an actual value entry that resides within a vehicle
            for (int i = 0; i < this.Count; i ++)
            {
                if (this[i].Value.Trim() == DepValue.ASTERISCK_VALUE)
                {
                    return true;
                }
            }
            return false;
        }
        /// <summary>
        /// Unlike the trigger lookup, this keeps every entry whose first line equals phys, in
        /// collection order. The "*" entry is added only when nothing matched, and if several
        /// exist, the last one wins. The result is empty, never null, when there is no match and no
        /// asterisk.
        /// </summary>
        public DepValueCollection FindByPhys(string phys)
        {
            // The following check is used with Actions that involve an option dropdown 
            // It is possible that the option the user selects may have more Values than triggers
            // Because of this, the following method will find the best trigger for the selected option's value
            DepValueCollection ret = new DepValueCollection();
            DepValue defaults = null;
            foreach (DepValue tv in this)
            {
                string[] s = tv.ValueToStringArray();
                if (s[0] == phys)
                {
                    ret.Add(tv);
                    continue;
                }
                if (s[0] == DepValue.ASTERISCK_VALUE)
                {
                    defaults = tv;
                }
            }
            // See if we found a perfect value match
            if (ret.Count <= 0)
            {
                // No luck, is there a default trigger provided using the asterisk?
                if (defaults != null)
                {
                    // We are good, just return the default trigger value
                    ret.Add(defaults);
                }
            }
            return ret;
        }
        /// <summary>
        /// "default" is an ordinary value entry, not a fallback like "*". This returns the position
        /// of the first entry whose trimmed value is "default", or -1 when there is none.
        /// </summary>
        public int DefaultIndex()
        {
            for (int i = 0; i < this.Count; i++)
            {
                if (this[i].Value.Trim() == DepValue.DEFAULT_VALUE)
                {
                    return i;
                }
            }
            return -1;
        }
    }
    [Serializable]
    public class DepValue
    {
        public const string DEFAULT_VALUE = "default";
        public const string ASTERISCK_VALUE = "*";
        // *************************
        [JsonProperty(Order = -4, PropertyName = "value")]
        public string Value { get; set; }
        [JsonProperty(Order = -3, PropertyName = "dep_items")]
        public DepItemCollection DepItems = new DepItemCollection();
        [JsonProperty(Order = -2, PropertyName = "dep_pages")]
        public DepPageCollection DepPages = new DepPageCollection();
        [JsonProperty(Order = -1, PropertyName = "dep_windows")]
        public DepWindowCollection DepWindows = new DepWindowCollection();
        /// <summary>
        /// Order 1 makes "sub_conds" serialize after "dep_cal_file" (Order 0), even though it is
        /// declared first.
        /// </summary>
        [JsonProperty(Order = 1, PropertyName = "sub_conds")]
        public SubCondCollection SubConds { get; set; } = new SubCondCollection();
        [JsonProperty(Order = 0, PropertyName = "dep_cal_file")]
        public string DepCalibrationFileName { get; set; }
        // ************************
        public string[] ValueToStringArray()
        {
            return Document.ValueToStringArray(Value);
        }
    }
    [Serializable]
    public class DepPageCollection : System.Collections.ObjectModel.Collection<DepPage>
    {
    }
    [Serializable]
    public class DepPage
    {
        [JsonProperty(Order = -2, PropertyName = "index")]
        public int Index { get; set; }
        [JsonProperty(Order = -1, PropertyName = "visible")]
        public bool Visible { get; set; }
        [JsonProperty(Order = 0, PropertyName = "enabled")]
        public bool Enabled { get; set; }
    }
    [Serializable]
    public class DepWindowCollection : System.Collections.ObjectModel.Collection<DepWindow>
    {
    }
    [Serializable]
    public class DepWindow
    {
        [JsonProperty(PropertyName = "title")]
        public string Title { get; set; }
        [JsonProperty(PropertyName = "visible")]
        public bool Visible { get; set; }
    }
    [Serializable]
    public class SubCondCollection : System.Collections.ObjectModel.Collection<SubCond>
    {

    }   
    [Serializable]
    public class SubCond
    {
        [JsonProperty(PropertyName = "name")]
        public string Name { get; set; }
        [JsonProperty(PropertyName = "value")]
        public string Value { get; set; }
    }

}
