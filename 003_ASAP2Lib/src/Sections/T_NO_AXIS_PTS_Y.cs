/*
 * Holds the Y-axis counterpart of NO_AXIS_PTS_X, with the same two positional parameters, position
 * and data type.
 */
namespace ASAP2Lib.Sections {
	using System.Collections.Generic;

	public class T_NO_AXIS_PTS_Y : SectionBase
	{
		public enum Fields
		{
			/// <summary>
			/// The getter converts on each access, so text outside 0..65535 throws
			/// OverflowException on read.
			/// </summary>
			F_Position = 0,
			F_DataType = 1
		}

		public T_NO_AXIS_PTS_Y(KeyWords.Value v, List<string> items)
			: base(v, items)
		{
			this.ProcessParams<Fields>();
		}

		/// <summary>
		/// [0] const
		/// </summary>
		public ushort P_Position { get { return System.Convert.ToUInt16(this.Params[(int)Fields.F_Position]); } }

		/// <summary>
		/// [1] - E_DataType
		/// </summary>
		public E_DataType.Values P_DataType { get { return E_DataType.ToValue(this.Params[(int)Fields.F_DataType]); } }
	}
}
