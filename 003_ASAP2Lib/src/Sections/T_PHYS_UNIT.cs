/*
 * Holds a PHYS_UNIT section with one string field. T_MEASUREMENT.Get_Unit prefers this unit over
 * the compu method's unit.
 */
namespace ASAP2Lib.Sections {
	using System.Collections.Generic;

	/// <summary>
	/// PHYS_UNIT physical unit 
	/// </summary>
	public class T_PHYS_UNIT : SectionBase //'ANCHOR_PHYS_UNIT
	{
		public enum Fields
		{
			F_Unit = 0 //string
		}

		public T_PHYS_UNIT(KeyWords.Value v, List<string> items) //'ANCHOR_PHYS_UNIT
			: base(v, items)
		{
			this.ProcessParams<Fields>();
		}

		/// <summary>
		/// FixDegreeChar is applied on each read, so Params keeps the raw text.
		/// </summary>
		public string P_Unit { get { return Common.FixDegreeChar(this.Params[(int)Fields.F_Unit]); } }
	}
}
