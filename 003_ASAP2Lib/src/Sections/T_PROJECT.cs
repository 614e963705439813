/*
 * Represents the project section, with its name, long identifier, and access to its child modules.
 */
namespace ASAP2Lib.Sections
{
	using System.Collections.Generic;

	public class T_PROJECT : SectionBase //'ANCHOR_PROJ
	{
		public enum Fields
		{
			F_Name = 0,
			F_LongIdentifier
		}

		public T_PROJECT(KeyWords.Value v, List<string> items)
			: base(v, items)
		{
			this.ProcessParams<Fields>();
		}

		public string P_Name { get { return this.Params[(int)Fields.F_Name]; } }
		public string P_LongIdentifier { get { return this.Params[(int)Fields.F_LongIdentifier]; } }

		/// <summary>
		/// Returns every child module. GetParam_MODULE picks one by ident, and an empty ident gives
		/// the first.
		/// </summary>
		public List<T_MODULE> GetList_MODULE() { return this.GetList<T_MODULE>(); }
		/// <summary>
		/// An empty ident returns the first module of the project.
		/// </summary>
		public T_MODULE GetParam_MODULE(string ident) { return this.GetParam<T_MODULE>(ident); }
	}
}
