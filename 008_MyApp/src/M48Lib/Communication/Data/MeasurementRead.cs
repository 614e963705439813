/*
 * Holds the raw bytes read for one ASAP2 measurement and the time of the read. The byte buffer is
 * always sized to the measurement's data type, and every copy into it takes exactly that many
 * bytes.
 */
using System;

using ASAP2Lib.Sections;

namespace M48Lib.Communication.Data
{
    public class MeasurementRead : EventArgs
    {
        // ***** ***** member variables

        private T_MEASUREMENT m_section;
        private byte[] m_values;
        private DateTime m_time;

        // ***** ***** constructors

        public MeasurementRead(T_MEASUREMENT section)
            : base()
        {
            Section = section;

            Values = new byte[Section.Get_DataType_Size()];
            Time = DateTime.Now;
        }

        public MeasurementRead(T_MEASUREMENT section, byte[] b)
            : base()
        {
            Section = section;

            Values = new byte[Section.Get_DataType_Size()];
            Time = DateTime.Now;

            // b must hold at least Get_DataType_Size() bytes, otherwise Array.Copy throws.
            Array.Copy(b, Values, Section.Get_DataType_Size());
        }

        public MeasurementRead(T_MEASUREMENT section, byte[] b, int offset)
            : base()
        {
            Section = section;

            Values = new byte[Section.Get_DataType_Size()];
            Time = DateTime.Now;

            Array.Copy(b, offset, Values, 0, Section.Get_DataType_Size());
        }

        // ***** ***** properties

        public T_MEASUREMENT Section
        {
            get { return m_section; }
            set { m_section = value; }
        }

        public byte[] Values
        {
            get { return m_values; }
            set { m_values = value; }
        }

        public DateTime Time
        {
            get { return m_time; }
            private set { m_time = value; }
        }

        // ***** ***** methods

        public void SetValues(byte[] b)
        {
            Array.Copy(b, Values, Section.Get_DataType_Size());
        }

        /// <summary>
        /// Reads the value from b starting at offset, for example from a larger response buffer.
        /// Time is not updated, so it still holds the time of construction.
        /// </summary>
        public void SetValues(byte[] b, int offset)
        {
            Array.Copy(b, offset, Values, 0, Section.Get_DataType_Size());
        }
    }
}
