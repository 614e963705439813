/*
 * Turns the child sections parsed under a module into public, name-keyed sorted dictionaries that
 * other sections use for lookups. The constructor binds the two positional fields. InitComponents
 * must run after parsing and before the sections that depend on these dictionaries are set up:
 * T_MEASUREMENT.InitComponents indexes DictCompuMethod by its conversion name, and
 * T_OUT_MEASUREMENT.InitComponents reads DictMeasurement.
 */
namespace ASAP2Lib.Sections
{
	using System.Collections.Generic;

	public class T_MODULE : SectionBase //'ANCHOR_MOD
	{
		/// <summary>
		/// Only the name and long identifier are positional, and their enum values are the indexes
		/// into Params.
		/// </summary>
		public enum Fields
		{
			F_Name = 0,
			F_LongIdentifier
			// followed by 'optional' params,
			// but they are stored in separate subcollections
		}

		public SortedDictionary<string, T_CHARACTERISTIC> DictCharacteristic = new SortedDictionary<string, T_CHARACTERISTIC>();
		public SortedDictionary<string, T_MEASUREMENT> DictMeasurement = new SortedDictionary<string, T_MEASUREMENT>();

		public SortedDictionary<string, T_AXIS_PTS> DictAxisPoints = new SortedDictionary<string, T_AXIS_PTS>();

		public SortedDictionary<string, T_RECORD_LAYOUT> DictRecordLayout = new SortedDictionary<string, T_RECORD_LAYOUT>();

		public SortedDictionary<string, T_COMPU_METHOD> DictCompuMethod = new SortedDictionary<string, T_COMPU_METHOD>();
		public SortedDictionary<string, T_COMPU_TAB> DictCompuTab = new SortedDictionary<string, T_COMPU_TAB>();
		public SortedDictionary<string, T_COMPU_VTAB> DictCompuVTab = new SortedDictionary<string, T_COMPU_VTAB>();

		public SortedDictionary<string, T_FUNCTION> DictFunction = new SortedDictionary<string, T_FUNCTION>();
		public SortedDictionary<string, T_GROUP> DictGroup = new SortedDictionary<string, T_GROUP>();

		public T_MODULE(KeyWords.Value v, List<string> items)
			: base(v, items)
		{
			this.ProcessParams<Fields>();
		}

		/// <summary>
		/// [ 0] - P_Name string
		/// </summary>
		public string P_Name { get { return this.Params[(int)Fields.F_Name]; } }

		/// <summary>
		/// [ 1] - P_LongIdentifier string
		/// </summary>
		public string P_LongIdentifier { get { return this.Params[(int)Fields.F_LongIdentifier]; } }

		/// <summary>
		/// These private getters only wrap GetList for each child type and feed the loops in
		/// InitComponents.
		/// </summary>
		private List<T_CHARACTERISTIC> v_CharacteristicList() { return this.GetList<T_CHARACTERISTIC>(); }
		private List<T_MEASUREMENT> v_MeasurementList() { return this.GetList<T_MEASUREMENT>(); }

		private List<T_AXIS_PTS> v_AxisPointsList() { return this.GetList<T_AXIS_PTS>(); }

		private List<T_RECORD_LAYOUT> v_RecordLayoutList() { return this.GetList<T_RECORD_LAYOUT>(); }

		private List<T_COMPU_METHOD> v_ConversionList() { return this.GetList<T_COMPU_METHOD>(); }
		private List<T_COMPU_TAB> v_CompuTabList() { return this.GetList<T_COMPU_TAB>(); }
		private List<T_COMPU_VTAB> v_CompuVTabList() { return this.GetList<T_COMPU_VTAB>(); }

		private List<T_FUNCTION> v_FunctionList() { return this.GetList<T_FUNCTION>(); }
		private List<T_GROUP> v_GroupList() { return this.GetList<T_GROUP>(); }

		/// <summary>
		/// Populates the Dictionaries (called after try_Parse_ThisModule)
		/// </summary>
		public void InitComponents()
		{
			// Each dictionary is cleared before it is refilled, so calling InitComponents again
			// rebuilds it instead of failing on keys that are already present. Add throws
			// ArgumentException if two characteristics share a name.
			this.DictCharacteristic.Clear();
			foreach (T_CHARACTERISTIC ch in this.v_CharacteristicList())
				this.DictCharacteristic.Add(ch.P_Name, ch);

			this.DictMeasurement.Clear();
			// Unlike the other types, measurements with duplicate names do not throw. The first
			// one in list order is kept and later ones are dropped silently.
			foreach (T_MEASUREMENT m in this.v_MeasurementList())
				if (!this.DictMeasurement.ContainsKey(m.P_Name))
					this.DictMeasurement.Add(m.P_Name, m);

			this.DictAxisPoints.Clear();
			foreach (T_AXIS_PTS ap in this.v_AxisPointsList())
				this.DictAxisPoints.Add(ap.P_Name, ap);

			this.DictRecordLayout.Clear();
			foreach (T_RECORD_LAYOUT rl in this.v_RecordLayoutList())
				this.DictRecordLayout.Add(rl.P_Name, rl);

			this.DictCompuMethod.Clear();
			// A measurement whose conversion name is missing here makes
			// T_MEASUREMENT.InitComponents throw KeyNotFoundException, so this dictionary has to
			// be filled before any measurement is set up.
			foreach (T_COMPU_METHOD cm in this.v_ConversionList())
				this.DictCompuMethod.Add(cm.P_Name, cm);

			this.DictFunction.Clear();
			foreach (T_FUNCTION f in this.v_FunctionList())
				this.DictFunction.Add(f.P_Name, f);

			this.DictGroup.Clear();
			// Groups are keyed by P_GroupName rather than P_Name.
			foreach (T_GROUP g in this.v_GroupList())
				this.DictGroup.Add(g.P_GroupName, g);

			this.DictCompuTab.Clear();
			foreach (T_COMPU_TAB ct in this.v_CompuTabList())
				this.DictCompuTab.Add(ct.P_Name, ct);

			this.DictCompuVTab.Clear();
			foreach (T_COMPU_VTAB cvt in this.v_CompuVTabList())
				this.DictCompuVTab.AddOverride(cvt.P_Name, cvt);
		}
	}
}
