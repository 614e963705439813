namespace ASAP2Lib.Sections {
	using System.Collections.Generic;

	/// <summary>
	/// Module-wide settings; its BYTE_ORDER feeds the byte order handed to each measurement.
	/// </summary>
	public class T_MOD_COMMON : SectionBase
	{
		public enum Fields
		{
			/// <summary>
			/// Only the comment is a fixed field; optional keywords are kept apart from Params.
			/// </summary>
			F_Comment = 0
			// optional params
			// BYTE_ORDER
			// DEPOSIT
			// ALIGNMENT_BYTE
			// ALIGNMENT_FLOAT16_IEEE
			// ALIGNMENT_FLOAT32_IEEE
			// ALIGNMENT_FLOAT64_IEEE
			// ALIGNMENT_INT64
			// ALIGNMENT_LONG
			// ALIGNMENT_WORD
			// S_REC_LAYOUT
		}

		public T_MOD_COMMON(KeyWords.Value v, List<string> items)
			: base(v, items)
		{
			this.ProcessParams<Fields>();
		}

		/// <summary>
		/// [0] - string
		/// </summary>
		public string P_Comment { get { return this.Params[(int)Fields.F_Comment]; } }
	}
}
