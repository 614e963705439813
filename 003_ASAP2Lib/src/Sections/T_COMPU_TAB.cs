/*
 * Reads the name, long identifier, conversion type and declared pair count of a conversion table
 * from its positional parameters, parsing each again on every access.
 * T_COMPU_METHOD.InitComponents keeps an instance in O_TAB when its own conversion type is
 * T_TAB_NOINTP.
 */
using System;
using System.Collections.Generic;

namespace ASAP2Lib.Sections
{
    public class T_COMPU_TAB : SectionBase
    {
        public enum Fields : int
        {
            F_Name = 0,
            F_LongIdentifier = 1,
            F_ConversionType = 2,
            F_NumberValuePairs = 3,
        }

        public T_COMPU_TAB(KeyWords.Value v, List<string> items)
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
        public E_ConversionType.Values P_ConversionType
        {
            get
            {
                return E_ConversionType.ToValue(Params[(int)Fields.F_ConversionType]);
            }
        }
        public UInt16 P_NumberValuePairs
        {
            get
            {
                // Convert.ToUInt16 reads decimal text; a value below 0 or above 65535 throws
                // OverflowException and non-digit text throws FormatException.
                return Convert.ToUInt16(Params[(int)Fields.F_NumberValuePairs]);
            }
        }
    }
}
