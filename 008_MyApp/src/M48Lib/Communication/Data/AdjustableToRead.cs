/*
 * Wraps a name so instances compare equal and sort by that name alone.
 */
using System;

namespace M48Lib.Communication.Data {

    public class AdjustableToRead : IEquatable<AdjustableToRead>, IComparable<AdjustableToRead>
    {
        private string name;
        public AdjustableToRead(string  name)
        {
            Name = name;
        }


        public string Name { get => name;set => name=value; }

        /// <summary>
        /// String == is an ordinal, case-sensitive match on Name.
        /// </summary>
        public bool Equals(AdjustableToRead other)
        {
            return Name == other.Name;
        }

        /// <summary>
        /// Sorting uses the current culture's string comparison, not the ordinal test Equals uses.
        /// </summary>
        public int CompareTo(AdjustableToRead other)
        {
            return Name.CompareTo(other.Name);
        }
    }
}
