/*
 * Holds pending map and vector writes and merges duplicates instead of storing them twice. Each
 * Add raises ItemAdded, whether the item was new or merged.
 */
using System;
using System.Linq;
using System.Collections.ObjectModel;

namespace M48Lib.Communication.Data
{
    [Serializable()]
    public class MapVectorToWriteCollection : Collection<MapVectorToWrite>
    {
        public class ItemAddedEventArgs : EventArgs
        {
            public MapVectorToWrite Item;

            public ItemAddedEventArgs(MapVectorToWrite item)
                : base()
            {
                Item = item;
            }
        }

        public event EventHandler<ItemAddedEventArgs> ItemAdded;

        public MapVectorToWriteCollection()
            : base()
        {

        }

        /// <summary>
        /// IndexOf relies on MapVectorToWrite.Equals, so a match needs the same name, address,
        /// source index and bytes. A match keeps its entry and gets a copy of the bytes. This
        /// method hides the base Add, so calls made through a Collection&lt;MapVectorToWrite&gt;
        /// reference skip it.
        /// </summary>
        public void Add(MapVectorToWrite item)
        {
            int index = IndexOf(item);
            if (index == -1)
                base.Add(item);
            else
            {
                Items[index].UpdateByteArray(item.ByteArray);
            }

            // Raised on both paths with the item passed in, not the stored instance it may have
            // been merged into.
            if (ItemAdded != null)
            {
                ItemAdded(this, new ItemAddedEventArgs(item));
            }
        }

        public void AddRange(MapVectorToWriteCollection c)
        {
            int i = 0;
            while (i < c.Count)
            {
                MapVectorToWrite item = c.Items[i];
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
        /// Keeps the first item for each name, in the original order; later items with that name
        /// are dropped even if their address or bytes differ.
        /// </summary>
        public MapVectorToWriteCollection ItemsWithUniqueName()
        {
            MapVectorToWriteCollection r = new MapVectorToWriteCollection();
            int i = 0;
            while (i < this.Count)
            {
                bool b = r.ContainsName(this.Items[i].Name);
                if (!b)
                {
                    r.Add(this.Items[i]);
                }

                i += 1;
            }

            return r;
        } // method
    } // class
}
