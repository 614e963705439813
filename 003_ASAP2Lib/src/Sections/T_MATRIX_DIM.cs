/*
 * Reads the three dimensions of a MATRIX_DIM section, parsing each stored string again on every
 * access; non-numeric text or a value above 65535 throws.
 */
using System;
using System.Collections.Generic;

namespace ASAP2Lib.Sections
{
    public class T_MATRIX_DIM : SectionBase
    {
        public enum Fields
        {
            F_xDim,
            F_yDim,
            F_zDim,
        }

        public T_MATRIX_DIM(KeyWords.Value v, List<string> items)
            : base(v, items)
        {
            ProcessParams<Fields>();
        }

        public UInt16 P_xDim { get { return Convert.ToUInt16( Params[(int)Fields.F_xDim]); } }
        public UInt16 P_yDim { get { return Convert.ToUInt16(Params[(int)Fields.F_yDim]); } }
        public UInt16 P_zDim { get { return Convert.ToUInt16(Params[(int)Fields.F_zDim]); } }

        /// <summary>
        /// The product is computed in int and then cast back. For example, 2, 3 and 4 give 24, but
        /// 300, 300 and 1 give 90000, which an unchecked cast truncates to 24464.
        /// </summary>
        public UInt16 NumberOfValues()
        {
            return (UInt16)(this.P_xDim * this.P_yDim * this.P_zDim); 
        }
    }
}
