/*
 * Holds a FUNCTION_VERSION section, whose single parameter, the version identifier, is returned as
 * the raw string at index zero of Params.
 */
using System.Collections.Generic;

namespace ASAP2Lib.Sections
{
    public class T_FUNCTION_VERSION : SectionBase
    {
        public enum Fields
        {
            F_VersionIdentifier
        }

        public T_FUNCTION_VERSION(KeyWords.Value v, List<string> items)
            : base(v, items)
        {
            ProcessParams<Fields>();
        }

        public string P_VersionIdentifier { get { return Params[(int)Fields.F_VersionIdentifier]; } }
    }
}
