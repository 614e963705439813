/*
 * Section that forwards construction to SectionBase and answers true from SkipParams, adding
 * nothing else.
 */
using System.Collections.Generic;

namespace ASAP2Lib.Sections
{
    public class T_A2ML : SectionBase
    {
        public T_A2ML(KeyWords.Value v, List<string> items) : base(v, items) { }

        public override bool SkipParams() { return true; }
    };
}
