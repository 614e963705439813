/*
 * Holds a NO_AXIS_PTS_X entry with two positional parameters, a position and a data type, both
 * read by index from Params.
 */
namespace ASAP2Lib.Sections {
	using System.Collections.Generic;

	public class T_NO_AXIS_PTS_X : SectionBase
	{
		public enum Fields
		{
			/// <summary>
			/// Position is parsed by Convert.ToUInt16 on every read, so non-numeric text or a value
			/// above 65535 throws at that point, not at construction.
			/// </summary>
			F_Position = 0,
			// hex
			F_DataType = 1
			// ENUM
		}

		public T_NO_AXIS_PTS_X(KeyWords.Value v, List<string> items)
			: base(v, items)
		{
			this.ProcessParams<Fields>();
		}

		/// <summary>
		/// [0]
		/// </summary>
		public ushort P_Position { get { return System.Convert.ToUInt16(this.Params[(int)Fields.F_Position]); } }

		/// <summary>
		/// [1]
		/// </summary>
		public E_DataType.Values P_DataType { get { return E_DataType.ToValue(this.Params[(int)Fields.F_DataType]); } }
	}
}
