/*
 * List of parsed sections, each held as an ISectionBase.
 */
using System.Collections.Generic;
using ASAP2Lib.Sections;

namespace ASAP2Lib
{
    public class SectionBaseCollection : List<ISectionBase>
    {
    }
}
