/*
 * Reads four positional parameters: a position number and three enumerated settings, data type,
 * index mode and address type, each converted from text by its enum's ToValue on every access.
 */
using System;
using System.Collections.Generic;

namespace ASAP2Lib.Sections
{
    public class T_FNC_VALUES : SectionBase
    {
        public enum Fields : int
        {
            F_Position = 0,
            F_DataType = 1,
            F_IndexMode = 2,
            F_AddressType = 3,
        }

        public T_FNC_VALUES(KeyWords.Value v, List<string> items)
            : base(v, items)
        {
            ProcessParams<Fields>();
        }

        
        //----------------------------------------------
        //
        //  ACCESSORS
        //
        //----------------------------------------------
        public UInt16 P_Position
        {
            get
            {
                // Decimal text via Convert.ToUInt16; a negative value or one above 65535 throws
                // OverflowException.
                return Convert.ToUInt16(Params[(int)Fields.F_Position]);
            }
        }
        public E_DataType.Values P_DataType
        {
            get
            {
                return E_DataType.ToValue(Params[(int)Fields.F_DataType]);
            }
        }
        public E_IndexMode.Values P_IndexMode
        {
            get
            {
                return E_IndexMode.ToValue(Params[(int)Fields.F_IndexMode]);
            }
        }
        public E_AddrType.Values P_AddressType
        {
            get
            {
                return E_AddrType.ToValue(Params[(int)Fields.F_AddressType]);
            }
        }
    }
}
