/*
 * A named physical value to write. Equality and ordering use Name only, so two writes to the same
 * name count as duplicates whatever their value.
 */
using System;

namespace M48Lib.Communication.Data
{
    [Serializable()]
    public class MeasurementToWrite : IComparable<MeasurementToWrite>, IEquatable<MeasurementToWrite>
    {
        public string Name { get; set; }
        public string PhysValue { get; set; }

        public MeasurementToWrite() { }

        public MeasurementToWrite(string name, string phys_value)
        {
            Name = name;
            PhysValue = phys_value;
        }

        public int CompareTo(MeasurementToWrite other)
        {
            return this.Name.CompareTo(other.Name);
        }

        public bool Equals(MeasurementToWrite other)
        {
            return this.Name == other.Name;
        }
    }
}
