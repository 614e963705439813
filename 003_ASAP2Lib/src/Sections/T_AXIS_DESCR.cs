using System;
using System.Collections.Generic;
using System.Linq;
using ASAP2Lib;
using System.Globalization;

namespace ASAP2Lib.Sections
{
    /***********************************************************************  
     * 
     * /begin AXIS_DESCR
     *   Attribute
     *   InputQuantity
     *   Conversion
     *   MaxAxisPoints
     *   LowerLimit
     *   UpperLimit
     * /end AXIS_DESCR

    Description:
           Definition for Axis Description / Axis Representation.
           AXIS_DESCR is used within the CHARACTERISTIC data structure block definition.

    P_Attribute -- Attribute: Type of the axis, e.g. FIX_AXIS or COM_AXIS.

    P_InputQuantity -- Input quantity: Input quantity for this axis or the keyword NO_INPUT_QUANTITY if no real values can be measured. TYPE: Any Measurement name or the keyword NO_INPUT_QUANTITY.

    P_Conversion -- Conversion: Conversion for axis values. This name refers to a COMPU_METHOD. If this axis does not have a conversion the constant NO_COMPU_METHOD can be used. TYPE: Conversion specification name or keyword NO_COMPU_METHOD.

    P_MaxAxisPoints -- Maximum axis points: Maximum number of axis points.

    P_LowerLimit -- Lowerlimit: Axis limits

    P_UpperLimit -- Upperlimit: Axis limits

    SubBlocks:

    PHYS_UNIT -- <Phys Unit> Physical unit for this axis if it differs from the unit of the conversion.

    AXIS_PTS_REF -- Reference to axis point list containing AXIS_PTS objects for this axis.

    DEPOSIT -- <Deposit> (optional) Memory storage of the axis.

    FORMAT -- <Format> Format of value to be displayed.

    FIX_AXIS_PAR_DIST -- <Fix axis parameter dist> (optional) Definition of a FIX_AXIS with calculation rule for axis points POINT = OFFSET + (DISTANCE * axis-point-index)

    */
    public class T_AXIS_DESCR : SectionBase
    {
        /// <summary>
        /// Member order must match the positional parameter order after the keyword, because each
        /// getter indexes Params by the enum's integer value.
        /// </summary>
        public enum Fields
        {
            F_Attribute, F_InputQuantity, F_Conversion, F_MaxAxisPoints, F_LowerLimit, F_UpperLimit
        };
        public T_AXIS_DESCR(KeyWords.Value v, List<string> items)
            : base(v, items)
        {
            ProcessParams<Fields>();
        }
        #region ParamGetters
        public E_AxisPointsType.Values P_Attribute
        {
            get
            {
                return E_AxisPointsType.ToValue(Params[(int)Fields.F_Attribute]);
            }
        }
        public string P_InputQuantity
        {
            get
            {
                return Params[(int)Fields.F_InputQuantity];
            }
        }
        public string P_Conversion
        {
            get
            {
                return Params[(int)Fields.F_Conversion];
            }
        }
        public UInt16 P_MaxAxisPoints
        {
            get
            {
                // Convert.ToUInt16 throws for negative values or values above 65535.
                return Convert.ToUInt16(Params[(int)Fields.F_MaxAxisPoints]);
            }
        }
        public double P_LowerLimit
        {
            get
            {
                // Parsed with the invariant culture so a decimal point reads the same on every
                // machine locale.
                double min = double.Parse(Params[(int)Fields.F_LowerLimit], NumberFormatInfo.InvariantInfo);
                // The lower limit is clamped up to Calibration.v_min_axis, so a file value below
                // that floor never reaches callers.
                return min < Calibration.v_min_axis ? Calibration.v_min_axis : min;
            }
        }
        public double P_UpperLimit
        {
            get
            {
                double max = double.Parse(Params[(int)Fields.F_UpperLimit], NumberFormatInfo.InvariantInfo);
                // The upper limit is clamped down to Calibration.v_max_axis, mirroring the
                // lower-limit clamp.
                return max > Calibration.v_max_axis ? Calibration.v_max_axis : max;
            }
        }
        #endregion

        #region SubBlocks:
        /// <summary>
        /// Get Param <Phys Unit>
        /// </summary>
        /// <returns>object of type T_PHYS_UNIT or null</returns>
        public T_PHYS_UNIT GetParam_PHYS_UNIT()
        {
            return GetParam<T_PHYS_UNIT>();

        }

        /// <summary>
        /// Get Param <AXIS_PTS_REF>
        /// </summary>
        /// <returns>object of type T_AXIS_PTS_REF or null</returns>
        public T_AXIS_PTS_REF GetParam_AXIS_PTS_REF()
        {
            return GetParam<T_AXIS_PTS_REF>();

        }

        /// <summary>
        /// Get Param <DEPOSIT>
        /// </summary>
        /// <returns>object of type T_DEPOSIT or null</returns>
        public T_DEPOSIT GetParam_DEPOSIT()
        {
            return GetParam<T_DEPOSIT>();

        }

        /// <summary>
        /// Get Param <FORMAT>
        /// </summary>
        /// <returns>object of type T_FORMAT or null</returns>
        public T_FORMAT GetParam_FORMAT()
        {
            return GetParam<T_FORMAT>();

        }

        /// <summary>
        /// Get Format String
        /// </summary>
        /// <returns>String: Format of variable</returns>
        public string Get_FORMAT__FormatString()
        {
            T_FORMAT _Format = GetParam_FORMAT();
            // A missing FORMAT block yields an empty string, which Get_FormatString treats as "not
            // set".
            return _Format == null ? "" : _Format.P_FormatString;
        }

        /// <summary>
        /// Get Param <COMPU_METHOD>
        /// </summary>
        /// <returns>String: Format Attrib of COMPU_METHOD</returns>
        public string Get_COMPU_METHOD__Format()
        {
            // O_Conversion stays null until InitComponents resolves it, and also when the
            // conversion is NO_COMPU_METHOD.
            if (O_Conversion == null)
                return "";
            return O_Conversion.P_Format;
        }

        /// <summary>
        /// Get Param <FIX_AXIS_PAR_DIST>
        /// </summary>
        /// <returns>object of type T_FIX_AXIS_PAR_DIST or null</returns>
        public T_FIX_AXIS_PAR_DIST GetParam_FIX_AXIS_PAR_DIST()
        {
            return GetParam<T_FIX_AXIS_PAR_DIST>();
        }
        #endregion SubBlocks:

        #region helper Properties

        private bool fLeastSignificantByteFirst;
        public bool LeastSignificantByteFirst
        {
            get
            {
                return fLeastSignificantByteFirst;
            }
        }
        /// <summary>
        /// Sets the Objets referenced inside the parameters of this Section
        /// </summary>
        /// <param name="m">module holding the referenced objects</param>
        /// <param name="least_significant_byte_first">little endiean format</param>
        public void InitComponents(T_MODULE m, bool least_significant_byte_first)
        {
            fLeastSignificantByteFirst = least_significant_byte_first;

            switch (P_Attribute)
            {
                case E_AxisPointsType.Values.T_FIX_AXIS:
                    {
                        // output of point distributions are not supported in this implementation
                        T_DEPOSIT _Deposit = GetParam_DEPOSIT();
                        // A FIX_AXIS is accepted only without a DEPOSIT or with an ABSOLUTE one;
                        // any other deposit mode throws.
                        if ((_Deposit != null) && (_Deposit.P_Mode != E_DepositType.Values.T_ABSOLUTE))
                            throw new Exception("FIX_AXIS_PAR_DIST not supported");
                        break;
                    }
                // A COM_AXIS needs no check here; its points come through AXIS_PTS_REF.
                case E_AxisPointsType.Values.T_COM_AXIS:
                    break;
                default:
                    // Every attribute other than FIX_AXIS and COM_AXIS aborts initialisation.
                    throw new Exception("T_AXIS_DESCR.InitComponents(..): unsupported attribute ");
            }

            if (P_InputQuantity != T_MEASUREMENT.NO_INPUT_QUANTITY_STR)
                O_InputQuantity = m.DictMeasurement[P_InputQuantity];
            if (P_Conversion != T_COMPU_METHOD.NO_COMPU_METHOD_STR)
                O_Conversion = m.DictCompuMethod[P_Conversion];

            T_AXIS_PTS_REF _PointsRef = GetParam_AXIS_PTS_REF();
            if (_PointsRef != null)
            {
                T_AXIS_PTS _Points;
                // Unlike the measurement and conversion lookups, an unknown axis point list is
                // tolerated and O_AxisPts stays null.
                if (m.DictAxisPoints.TryGetValue(_PointsRef.P_AxisPoints, out _Points))
                    O_AxisPts = _Points;
            }

        }

        public string Get_FormatString()
        {
            // Wenn das Rescale-Format nicht gesetzt wurde, 
            // nutze die Voreinstellung des COMPU_METHOD-Objektes
            string _fs = Get_FORMAT__FormatString();
            // An axis-level FORMAT overrides the COMPU_METHOD format; only an empty or absent one
            // falls back.
            return _fs == "" ? Get_COMPU_METHOD__Format() : _fs;
        }

        /// <summary>
        /// Get Unit
        /// </summary>
        /// <returns>String: unit</returns>
        public string Get_Unit()
        {
            T_PHYS_UNIT _Phys = GetParam_PHYS_UNIT();
            if (_Phys != null)
                return _Phys.P_Unit;

            // A PHYS_UNIT on the axis overrides the conversion's unit; with neither, the result is
            // empty.
            return O_Conversion == null ? "" : O_Conversion.P_Unit;
        }

        #endregion


        #region shortcuts

        public T_AXIS_PTS O_AxisPts;
        public T_MEASUREMENT O_InputQuantity;
        public T_COMPU_METHOD O_Conversion;

        #endregion





    }
}
