/*
 * Wraps a NUMBER section whose single positional value is exposed as a ushort.
 */
namespace ASAP2Lib.Sections
{
	using System;
	using System.Collections.Generic;

	public class T_NUMBER : SectionBase
	{
		public enum Fields
		{
			/// <summary>
			/// Converted on every read, so text outside 0..65535 throws OverflowException.
			/// </summary>
			F_Number = 0
			// const
		}

		public T_NUMBER(KeyWords.Value v, List<string> items)
			: base(v, items)
		{
			this.ProcessParams<Fields>();
		}

		/// <summary>
		/// [0] - const
		/// </summary>
		public ushort P_Number { get { return System.Convert.ToUInt16(this.Params[(int)Fields.F_Number]); } }
	}
}
