/*
 * Gives typed access to the four values of an AXIS_PTS_Y block: the position, data type, index
 * order and addressing of the Y axis points. Each read converts the stored string again, using the
 * matching enum's ToValue or Convert.
 */
using System;
using System.Collections.Generic;
using ASAP2Lib;

namespace ASAP2Lib.Sections
{
    /*
    /begin AXIS_PTS_Y
        <position>          16-bit unsigned integer 
        <datatype>          enum E_DataType
        <indexIncr>         enum E_IndexOrder
        <addressing>        enum E_AddrType
      /end AXIS_PTS_Y
    */
    public class T_AXIS_PTS_Y : SectionBase
    {
        /// <summary>
        /// Params is indexed by each member's number, so this order must match the order of values
        /// in the block.
        /// </summary>
        public enum Fields { F_Position, F_DataType, F_IndexIncr, F_Addressing };
        public T_AXIS_PTS_Y(KeyWords.Value v, List<string> items)
            : base(v, items)
        {
            ProcessParams<Fields>();
        }
        /* Types */

        public UInt16 P_Position
        {
            get
            {
                // Read as a decimal number, so a value above 65535 or one that is not numeric
                // throws.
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
        public E_IndexOrder.Values P_IndexIncr
        {
            get
            {
                return E_IndexOrder.ToValue(Params[(int)Fields.F_IndexIncr]);
            }
        }

        public E_AddrType.Values P_Addressing
        {
            get
            {
                return E_AddrType.ToValue(Params[(int)Fields.F_Addressing]);
            }
        }
    }
}
