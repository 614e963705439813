/*
 * Reads the name, long identifier and declared pair count of a range-based verbal table from its
 * positional parameters, one accessor per field of the Fields enum, each parsed again on every
 * access.
 */
using System;
using System.Collections.Generic;

namespace ASAP2Lib.Sections
{
    public class T_COMPU_VTAB_RANGE : SectionBase
    {
        public enum Fields : int
        {
            F_Name = 0,
            F_LongIdentifier = 1,
            F_NumberValuePairs = 2,
        }

        public T_COMPU_VTAB_RANGE(KeyWords.Value v, List<string> items)
            : base(v, items)
        {
            ProcessParams<Fields>();
        }

        //----------------------------------------------
        //
        //  ACCESSORS
        //
        //----------------------------------------------
        public string P_Name
        {
            get
            {
                return Params[(int)Fields.F_Name];
            }
        }
        public string P_LongIdentifier
        {
            get
            {
                return Params[(int)Fields.F_LongIdentifier];
            }
        }
        public UInt16 P_NumberValuePairs
        {
            get
            {
                // Decimal text via Convert.ToUInt16; a value outside 0–65535 throws
                // OverflowException and non-digit text throws FormatException.
                return Convert.ToUInt16(Params[(int)Fields.F_NumberValuePairs]);
            }
        }
    }
}
