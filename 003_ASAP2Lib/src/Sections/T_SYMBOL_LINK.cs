/*
 * Reads a symbol name and an offset from the section's parameters, in that order.
 */
using System;
using System.Collections.Generic;


namespace ASAP2Lib.Sections
{
    public class T_SYMBOL_LINK : SectionBase
    {
        public enum Fields
        {
            F_SymbolName,
            F_Offset,
        };

        public T_SYMBOL_LINK(KeyWords.Value v, List<string> items) : base(v, items)
        {
            ProcessParams<Fields>();
        }

        public string P_SymbolName { get => Params[(int)Fields.F_SymbolName]; }
        /// <summary>
        /// Parsed on every read, so text that is not a 32-bit integer throws here.
        /// </summary>
        public int P_Offset { get => Convert.ToInt32(Params[(int)Fields.F_Offset]); }
    };
}
