/*
 * Holds pending measurement writes with at most one entry per name, added through this class's
 * Add. Every Add raises ItemAdded, and lookups scan the list in order by name.
 */
using System;
using System.Linq;
using System.Collections.ObjectModel;

using ASAP2Lib;
using ASAP2Lib.Sections;

namespace M48Lib.Communication.Data
{
    [Serializable()]
    public class MeasurementToWriteCollection : Collection<MeasurementToWrite>
    {
        public class ItemAddedEventArgs : EventArgs
        {
            public MeasurementToWrite Item;

            public ItemAddedEventArgs(MeasurementToWrite item)
                : base()
            {
                Item = item;
            }
        }

        public event EventHandler<ItemAddedEventArgs> ItemAdded;

        public MeasurementToWriteCollection()
            : base()
        {

        }

        /// <summary>
        /// IndexOf matches by Name alone, so adding an existing name just overwrites its PhysValue.
        /// The event fires either way, with the item that was passed in.
        /// </summary>
        public void Add(MeasurementToWrite item)
        {
            int index = IndexOf(item);
            if (index == -1)
                base.Add(item);
            else
            {
                this[index].PhysValue = item.PhysValue;
            }

            if (ItemAdded != null)
            {
                ItemAdded(this, new ItemAddedEventArgs(item));
            }
        }

        public void AddRange(MeasurementToWriteCollection c)
        {
            int i = 0;
            while (i < c.Count)
            {
                MeasurementToWrite item = c.Items[i];
                this.Add(item);
                i += 1;
            }
        }

        public bool ContainsName(string name)
        {
            int i = 0;
            while (i < Count)
            {
                bool b = (Items[i].Name == name);
                if (b)
                    return true;
                else
                    i += 1;
            }

            return false;
        }

        /// <summary>
        /// Returns the first item whose name matches, or null when none does.
        /// </summary>
        public MeasurementToWrite GetItemByName(string name)
        {
            MeasurementToWrite r = null;
            foreach (MeasurementToWrite i in this)
            {
                if (i.Name.Equals(name))
                {
                    r = i;
                    break;
                }
            }
            return r;
        }
    }
}
