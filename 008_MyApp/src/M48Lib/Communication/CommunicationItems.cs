/*
 * Holds the data objects exchanged with the ECU layer: descriptors of what to read or write, and
 * buffers for values read back. A reflection extension copies compatible properties between any
 * two objects by name. Read results (AdjustableRead, MapVectorRead) allocate a raw byte buffer
 * sized from a data type size, timestamp themselves at construction and offer hex dumps. The
 * to-read and to-write collections use the default equality comparer in Contains and IndexOf, so
 * entries whose type compares by Name are deduplicated or merged by name. ItemsToWrite bundles
 * three write collections and round-trips through an XML string.
 */
using System;
using System.Linq;
using System.Reflection;

public static class Reflection
{

    /// <summary>
    /// Pairs each source property with the destination property of the same name. The pair is kept
    /// only if the source is readable and the destination has a non-static, non-private setter of a
    /// type assignable from the source type. GetSetMethod(true) also returns non-public setters, so
    /// protected or internal ones qualify. Example: an int source and a long destination of the
    /// same name are skipped, because long is not assignable from int.
    /// </summary>
    public static void CopyProperties(this object source, object destination, string[] skip_props = null)
    {
        // Either argument being null throws here, before any reflection work.
        if (source == null || destination == null) throw new Exception("Properties could not be copied, destination object is null");

        var destination_type = destination.GetType();

        // The query is lazy and is only evaluated by the foreach below.
        var selectedProperties = source.GetType().GetProperties()
          .Select(sp => new { source_prop = sp, destination_prop = destination_type.GetProperty(sp.Name) })
          .Where(p => p.source_prop.CanRead &&
                      p.destination_prop != null &&
                      p.destination_prop.GetSetMethod(true) != null &&
                      !p.destination_prop.GetSetMethod(true).IsPrivate &&
                      (p.destination_prop.GetSetMethod(true).Attributes & MethodAttributes.Static) == 0 &&
                      p.destination_prop.PropertyType.IsAssignableFrom(p.source_prop.PropertyType))
          .Select(p => new { p.source_prop, p.destination_prop });
        foreach (var selectedProperty in selectedProperties)
        {
            // Skip names are matched against the destination name, which always equals the source
            // name here.
            if (skip_props == null || !skip_props.Contains(selectedProperty.destination_prop.Name))
            {
                try
                {
                    // The empty catch means a throwing getter or setter skips only this property,
                    // and the remaining properties are still copied.
                    selectedProperty.destination_prop.SetValue(destination, selectedProperty.source_prop.GetValue(source, null), null);
                }
                catch (Exception)
                {

                }
            }
        }
    }
}

namespace M48Lib.Communication
{
    namespace Data
    {

        /// <summary>
        /// Read result for one characteristic, passed as EventArgs. The buffer length is fixed at
        /// construction from the section's data type size. Time can only be set inside the class,
        /// here only by the constructor.
        /// </summary>
        public class AdjustableRead : EventArgs
        {
            #region Properties
            ASAP2Lib.Sections.T_CHARACTERISTIC m_Section;
            byte[] m_Values;
            DateTime _Time;
            #endregion

            #region Public Interface
            public AdjustableRead(ASAP2Lib.Sections.T_CHARACTERISTIC section)
            {
                Section = section;
                // Section must be non-null here. Example: a data type size of 4 gives a 4-byte
                // buffer.
                Values = new byte[(int)Section.Get_RECORD_LAYOUT__DataType_Size()];
                Time = DateTime.Now;
            }

            public ASAP2Lib.Sections.T_CHARACTERISTIC Section
            {
                get { return m_Section; }
                set { m_Section = value; }
            }

            public byte[] Values
            {
                get { return m_Values; }
                set { m_Values = value; }
            }

            public DateTime Time
            {
                get { return _Time; }
                private set { _Time = value; }
            }

            /// <summary>
            /// Copies exactly data-type-size bytes from the start of b. Array.Copy throws if b is
            /// shorter, or if Values was replaced by a shorter array.
            /// </summary>
            public void SetValues(byte[] b)
            {
                Array.Copy(b, Values, (int)Section.Get_RECORD_LAYOUT__DataType_Size());
            }
            /// <summary>
            /// Copies the same byte count, so dst_offset plus the size must fit in Values. With the
            /// buffer as allocated by the constructor, only dst_offset 0 fits.
            /// </summary>
            public void SetValues(byte[] b,int src_offset,int dst_offset)
            {
                Array.Copy(b,src_offset,Values, dst_offset, (int)Section.Get_RECORD_LAYOUT__DataType_Size());
            }
            /// <summary>
            /// Produces uppercase hex bytes, each followed by a space. Example: {0x0A, 0xFF} gives
            /// "0A FF " with a trailing space.
            /// </summary>
            public string ValuesToString()
            {
                string res = "";
                for (int i = 0; i < Values.Length; i += 1)
                {
                    res += (Values[i].ToString("X2") + " ");
                }
                return res;
            }


        }
        #endregion
        /// <summary>
        /// Collection that ignores an item already present according to the default equality
        /// comparer of AdjustableToRead.
        /// </summary>
        public class AdjustableToReadCollection : System.Collections.ObjectModel.Collection<AdjustableToRead>
        {
            public AdjustableToReadCollection() : base() { }

            /// <summary>
            /// Because this hides Collection.Add with new, deduplication applies only to calls made
            /// through this type. Calls through Collection&lt;T&gt; or IList&lt;T&gt; reach the
            /// base Add directly.
            /// </summary>
            public new void Add(AdjustableToRead c)
            {
                if (!this.Items.Contains(c)) base.Add(c);
            }

            /// <summary>
            /// Each item goes through the deduplicating Add. A null c throws
            /// NullReferenceException.
            /// </summary>
            public void AddRange(AdjustableToReadCollection c)
            {
                for (int i = 0; i < c.Count; i += 1)
                    this.Add(c.Items[i]);
            }

        }

        /// <summary>
        /// Pairs a name with a physical value kept as text. Ordering and IEquatable equality look
        /// only at Name, so entries with the same name but different values count as equal.
        /// Object.Equals is not overridden here.
        /// </summary>
        [Serializable]
        public class AdjustableToWrite : IComparable<AdjustableToWrite>, IEquatable<AdjustableToWrite>
        {
            #region Properties
            public string Name { get; set; }
            public string PhysValue { get; set; }
            #endregion

            #region Constructors
            public AdjustableToWrite() { }

            public AdjustableToWrite(string name, string phys_value) { Name = name; PhysValue = phys_value; }

            #endregion

            #region Public Interface

            /// <summary>
            /// Uses culture-sensitive string comparison, and throws if this Name is null.
            /// </summary>
            public int CompareTo(AdjustableToWrite other)
            {
                return this.Name.CompareTo(other.Name);
            }

            public bool Equals(AdjustableToWrite other)
            {
                return this.Name == other.Name;
            }
            #endregion
        }

        /// <summary>
        /// Name-keyed collection of values to write that raises ItemAdded on each Add unless told
        /// to skip it.
        /// </summary>
        [Serializable]
        public class AdjustableToWriteCollection : System.Collections.ObjectModel.Collection<AdjustableToWrite>
        {
            #region Interface
            /// <summary>
            /// Carries the item passed to Add, not the stored instance, which differs when an
            /// existing entry was updated.
            /// </summary>
            public class ItemAddedEventArgs : EventArgs
            {
                public ItemAddedEventArgs(AdjustableToWrite item) : base()
                {
                    this.Item = item;
                }
                public AdjustableToWrite Item;
            }
            #endregion
            #region Event ItemAdded
            public event EventHandler<ItemAddedEventArgs> ItemAdded;
            #endregion
            #region Constructors

            public AdjustableToWriteCollection() : base() { }
            /// <summary>
            /// Add runs inside the constructor, when no handler can be subscribed yet, so no event
            /// reaches anyone.
            /// </summary>
            public AdjustableToWriteCollection(AdjustableToWrite item) { this.Add(item); }
            public AdjustableToWriteCollection(string name, string phys_value) { this.Add(new AdjustableToWrite(name, phys_value)); }
            #endregion

            #region Public Interface

            /// <summary>
            /// Hides the base Add so that plain Add calls merge by name and raise the event.
            /// </summary>
            public new void Add(AdjustableToWrite item)
            {
                this.Add(item, skip_event: false);
            }
            /// <summary>
            /// Lets callers write Add(item, ADD_ITEM_AND_SKIP_EVENT) in place of a bare true.
            /// </summary>
            public const bool ADD_ITEM_AND_SKIP_EVENT = true;
            /// <summary>
            /// Add item
            /// </summary>
            /// <param name="item"></param>
            /// <param name="skip_event">true: item is added and no event is raised</param>
            public void Add(AdjustableToWrite item, bool skip_event)
            {
                // IndexOf matches by Name through IEquatable. Example: the collection holds
                // ("Gain","1") and ("Gain","2") is added. The stored PhysValue becomes "2", Count
                // stays 1, and the event still fires.
                var pos = this.IndexOf(item); //search for existing item
                if (pos == -1) base.Add(item); //none found, add new item
                else this.Items[pos].PhysValue = item.PhysValue; //if found change item value                      
                if (skip_event) return;
                //raise ItemAdded event
                var eh = ItemAdded;
                if (eh == null) return;
                eh(this, new ItemAddedEventArgs(item));
            }

            /// <summary>
            /// Each item is merged individually, so one ItemAdded fires per item of c.
            /// </summary>
            public void AddRange(AdjustableToWriteCollection c)
            {
                for (int i = 0; i < c.Count; i += 1)
                    this.Add(c.Items[i]);
            }
            /// <summary>
            /// Check if item exist by name
            /// </summary>
            /// <param name="name">name to seatch for</param>
            /// <returns></returns>
            public bool ContainsName(string name)
            {

                // Linear scan using ordinal string equality. Returns false for an empty
                // collection.
                for (int i = 0; i < this.Count; i += 1)
                    if (this.Items[i].Name == name) return true;
                return false;
            }

            /// <summary>
            /// Get item by its name
            /// </summary>
            /// <param name="name">item's name</param>
            /// <returns></returns>
            public AdjustableToWrite GetItemByName(string name)
            {
                // Returns the first entry whose name matches, or null if none does. An entry with
                // a null Name throws at the Equals call.
                AdjustableToWrite item = null;
                foreach (AdjustableToWrite s in this)
                {
                    if (s.Name.Equals(name))
                    {
                        item = s;
                        break;
                    }
                }
                return item;
            }
            #endregion

        }
      
        /// <summary>
        /// Bundles various changes to adjustables and
        /// measurements to be sent to ECU
        /// </summary>
        public class ItemsToWrite : MyApp.Interfaces.IPubnubPart
        {
            /// <summary>
            /// Any of the three collections may be null. Count treats a null collection as zero
            /// items.
            /// </summary>
            private AdjustableToWriteCollection m_AdjustablesToWrite;
            private MapVectorToWriteCollection m_MapVectorsToWrite;
            private MeasurementToWriteCollection m_MeasurementsToWrite;

            public AdjustableToWriteCollection AdjustablesToWrite
            {
                get { return m_AdjustablesToWrite; }
                set { m_AdjustablesToWrite = value; }
            }

            public MapVectorToWriteCollection MapVectorsToWrite
            {
                get { return m_MapVectorsToWrite; }
                set { m_MapVectorsToWrite = value; }
            }

            public MeasurementToWriteCollection MeasurementsToWrite
            {
                get { return m_MeasurementsToWrite; }
                set { m_MeasurementsToWrite = value; }
            }
            /// <summary>
            /// Get number of elements to write
            /// </summary>
            /// <returns></returns>
            public int Count()
            {
                // Example: 2 adjustables, null map vectors and 3 measurements give 5.
                int a = AdjustablesToWrite == null ? 0 : Enumerable.Count(AdjustablesToWrite);
                int m = MapVectorsToWrite == null ? 0 : Enumerable.Count(MapVectorsToWrite);
                int me = MeasurementsToWrite == null ? 0 : Enumerable.Count(MeasurementsToWrite);
                return a + m + me;
            }
            public ItemsToWrite() : base() { }

            /// <summary>
            /// Stores the given references as they are, so later changes to these collections show
            /// through this object.
            /// </summary>
            public ItemsToWrite(AdjustableToWriteCollection adjustables_to_write,
                                  MapVectorToWriteCollection map_vectors_to_write,
                                  MeasurementToWriteCollection measurements_to_write) : base()
            {
                this.AdjustablesToWrite = adjustables_to_write;
                this.MapVectorsToWrite = map_vectors_to_write;
                this.MeasurementsToWrite = measurements_to_write;
            }
            /// <summary>
            /// Returns a new instance parsed from XML and leaves this instance untouched. The
            /// caller must cast the result. Prohibiting DTDs and clearing the resolver makes input
            /// containing a DTD throw. Malformed XML surfaces as an InvalidOperationException from
            /// Deserialize.
            /// </summary>
            public object FromPubnubString(string t)
            {
                ItemsToWrite o;
                // XmlSerializer requires the public parameterless constructor and the public
                // get/set collection properties of this class.
                System.Xml.Serialization.XmlSerializer serializer = new System.Xml.Serialization.XmlSerializer(typeof(ItemsToWrite));
                var settings = new System.Xml.XmlReaderSettings { DtdProcessing = System.Xml.DtdProcessing.Prohibit, XmlResolver = null };
                using (System.IO.TextReader reader = new System.IO.StringReader(t))
                using (System.Xml.XmlReader xml_reader = System.Xml.XmlReader.Create(reader, settings))
                {
                    o = (ItemsToWrite)serializer.Deserialize(xml_reader);
                }
                return o;
            }

            /// <summary>
            /// Serializes the public properties to XML. Because StringWriter reports UTF-16, the
            /// XML declaration names utf-16.
            /// </summary>
            public string ToPubnubString()
            {
                string temp = "";
                System.Xml.Serialization.XmlSerializer serializer = new System.Xml.Serialization.XmlSerializer(typeof(ItemsToWrite));
                using (System.IO.StringWriter writer = new System.IO.StringWriter())
                {
                    serializer.Serialize(writer, this);
                    temp = writer.ToString();
                }
                if (string.IsNullOrEmpty(temp))
                    return "";
                return temp;
            }
        }
    }
    namespace Data
    {
        /// <summary>
        /// Buffer for the bytes read from one map vector, sized NumPoints times DataTypeSize.
        /// Example: 16 points of 2 bytes give 32 bytes. Time is stamped at construction.
        /// </summary>
        public class MapVectorRead
        {
            private string _Name;
        private int _NumPoints;
        private int _DataTypeSize;
        byte[] _Values;
        DateTime _Time;

        /// <summary>
        /// Copies the size information from the request. The start address is not kept.
        /// </summary>
        public MapVectorRead(MapVectorToRead m)
        {
            Name = m.Name;
            NumPoints = m.NumPoints;
            DataTypeSize = m.DataTypeSize;
            Values = new byte[NumPoints * DataTypeSize];
            Time = DateTime.Now;
        }

        public MapVectorRead(string name, int num_points, int data_type_size)
        {

            Name = name; NumPoints = num_points; DataTypeSize = data_type_size;
            Values = new byte[NumPoints * DataTypeSize];
            Time = DateTime.Now;
        }
        /// <summary>
        /// Get number of bytes read
        /// </summary>
        /// <returns></returns>
        public int GetNumberOfBytesRead()
        {
            return NumPoints * DataTypeSize;
        }
        public string Name
        {
            get { return _Name; }
            set { _Name = value; }
        }

        public int NumPoints
        {
            get { return _NumPoints; }
            set { _NumPoints = value; }
        }

        public int DataTypeSize
        {
            get { return _DataTypeSize; }
            set { _DataTypeSize = value; }
        }

        public byte[] Values
        {
            get { return _Values; }
            set { _Values = value; }
        }

        public DateTime Time
        {
            get { return _Time; }
            private set { _Time = value; }
        }
        /// <summary>
        /// Lets the buffer be filled piecewise. Example: 32 bytes can arrive as two 16-byte blocks,
        /// copied at dst_offset 0 and then 16.
        /// </summary>
        public void SetValues(byte[] b, int dst_offset, int len)
        {
            Array.Copy(b, 0, Values, dst_offset, len);
        }
        public void SetValues(byte[] b, int src_offset, int dst_offset, int len)
        {
            Array.Copy(b, src_offset, Values, dst_offset, len);
        }
        /// <summary>
        /// Replaces the caller's array with a new one of decimal byte strings. Example: 255 becomes
        /// "255".
        /// </summary>
        public void ValuesToStrings(ref string[] s)
        {
            s = new String[Values.Length];
            for (int i = 0; i < Values.Length; i += 1)
            {
                s[i] = Values[i].ToString();
            }
        }

        public string ValuesToString()
        {
            string res = "";
            for (int i = 0; i < Values.Length; i += 1)
            {
                res += (Values[i].ToString("X2") + " ");
            }
            return res;
        }
    }

    /// <summary>
    /// Describes a map vector to read by name, point count, element size and start address.
    /// Ordering and IEquatable equality use Name only.
    /// </summary>
    public class MapVectorToRead : IComparable<MapVectorToRead>, IEquatable<MapVectorToRead>
        {
            #region Properties
            private string _Name;
            private int _NumPoints;
            private int _DataTypeSize;
            private Int64 _StartAddress;
            #endregion

            #region Constructors

            public MapVectorToRead(MapVectorToWrite m)
            {
                Name = m.Name;
                NumPoints = m.NumPoints;
                DataTypeSize = m.DataTypeSize;
                StartAddress = m.StartAddress;
            }

            public MapVectorToRead(string name, int num_points, int data_type_size, Int64 start_address)
            {
                Name = name; NumPoints = num_points; DataTypeSize = data_type_size; StartAddress = start_address;

            }
            #endregion

            #region Public Interface

            /// <summary>
            /// Byte count for the read. Example: 8 points of 4 bytes give 32.
            /// </summary>
            public int GetNumberOfBytesToRead()
            {
                return NumPoints * DataTypeSize;
            }

            public string Name
            {
                get { return _Name; }
                set { _Name = value; }
            }

            public int NumPoints
            {
                get { return _NumPoints; }
                set { _NumPoints = value; }
            }

            public int DataTypeSize
            {
                get { return _DataTypeSize; }
                set { _DataTypeSize = value; }
            }

            public Int64 StartAddress
            {
                get { return _StartAddress; }
                set { _StartAddress = value; }
            }
            #endregion

            public int CompareTo(MapVectorToRead other)
            {
                // Culture-sensitive comparison, which throws if this Name is null.
                return this.Name.CompareTo(other.Name);
            }

            public bool Equals(MapVectorToRead other)
            {
                return this.Name == other.Name;
            }
            /// <summary>
            /// Convert from Map Vector
            /// </summary>
            /// <param name="v"></param>
            /// <returns></returns>
            public static MapVectorToRead BuildItem(ASAP2Lib.M_VECTOR v)
            {
                return new MapVectorToRead(v.Name, (int)v.NumPoints, (int)v.DataType.Get_Size(), (long)v.StartAddress);
            }
        }

        /// <summary>
        /// Collection that skips requests already present. Because MapVectorToRead equality is by
        /// Name, a second vector with the same name but another address is ignored.
        /// </summary>
        public class MapVectorToReadCollection : System.Collections.ObjectModel.Collection<MapVectorToRead>
        {
            #region Constructors
            public MapVectorToReadCollection() : base() { }
            #endregion
            #region Public Interface
            /// <summary>
            /// Hides the base Add, so deduplication holds only for calls made through this type.
            /// </summary>
            public new void Add(MapVectorToRead item)
            {
                if (!this.Items.Contains(item)) base.Add(item);
            }

            /// <summary>
            /// Each item passes through the deduplicating Add, so the first entry with a given name
            /// wins.
            /// </summary>
            public void AddRange(MapVectorToReadCollection c)
            {
                for (int i = 0; i < c.Count; i += 1)
                    this.Add(c.Items[i]);
            }
            #endregion
        }

    }
}
