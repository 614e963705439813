/*
 * Wraps an ASAP2 measurement that is to be read, and exposes its name, ECU address and data size.
 * Items are compared and matched by name only.
 */
using System;
using ASAP2Lib.Sections;

namespace M48Lib.Communication.Data
{
    public class MeasurementToRead : IComparable<MeasurementToRead>, IEquatable<MeasurementToRead>
    {
        private T_MEASUREMENT m_section;

        public MeasurementToRead(T_MEASUREMENT s)
        {
            this.Section = s;
        }

        /// <summary>
        /// With no section, Name is "", Address is 0 and Size is 0, so sorting and lookups do not
        /// fail on an empty item.
        /// </summary>
        public string Name
        {
            get
            {
                if (Section == null)
                {
                    return "";
                }
                else
                {
                    return Section.P_Name;
                }
            }
        }

        public T_MEASUREMENT Section
        {
            get { return m_section; }
            set { m_section = value; }
        }

        public uint Address
        {
            get
            {
                if (Section == null)
                {
                    return 0;
                }
                else
                {
                    return Section.Get_ECU_ADDRESS__Address();
                }
            }
        }

        public byte Size
        {
            get
            {
                if (Section == null)
                {
                    return 0;
                }
                else
                {
                    return Section.Get_DataType_Size();
                }
            }
        }

        /// <summary>
        /// Uses string.CompareTo, which follows the current culture, while Equals compares names
        /// ordinally.
        /// </summary>
        public int CompareTo(MeasurementToRead other)
        {
            return this.Name.CompareTo(other.Name);
        }

        public bool Equals(MeasurementToRead other)
        {
            return this.Name.Equals(other.Name);
        }
    }
}
