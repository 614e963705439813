/*
 * Resolves the identifiers listed in an OUT_MEASUREMENT section into measurement objects taken
 * from the module.
 */
namespace ASAP2Lib.Sections
{
	using System.Collections.Generic;

	public class T_OUT_MEASUREMENT : SectionBase //'OUT_MEASUREMENT_NL
	{
		/// <summary>Measurement-objects looked-up in Module-instance dictionary
		/// </summary>
		public SortedDictionary<string, T_MEASUREMENT> O_Measurements = new SortedDictionary<string, T_MEASUREMENT>();

		public T_OUT_MEASUREMENT(KeyWords.Value v, List<string> items)
			: base(v, items)
		{ }

		public List<string> Get_Identifiers() { return this._unprocessed_items; }

		/// <summary>
		/// Must run after T_MODULE.InitComponents. Names missing from DictMeasurement are skipped,
		/// and a name listed twice makes Add throw.
		/// </summary>
		public void InitComponents(T_MODULE m)
		{
			foreach (string s in this.Get_Identifiers())
			{
				T_MEASUREMENT meas;
				if(m.DictMeasurement.TryGetValue(s, out meas))
					this.O_Measurements.Add(s, meas);
			}
		}
	}
}
