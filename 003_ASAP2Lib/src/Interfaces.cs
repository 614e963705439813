using System;
using System.Collections.Generic;

namespace ASAP2Lib
{
    /// <summary>
    /// Receives the progress of the A2L processing steps.
    /// </summary>
    public interface IProgressReporter
    {
        void ReportProgress(string step, int total, int stepNo, string text);
    }

    /// <summary>
    /// A section whose raw bytes convert to physical values (MEASUREMENT, CHARACTERISTIC).
    /// </summary>
    public interface ISectionPhys
    {
        string Get_Name();
        string Get_Unit();
        UInt32 Get_Address();
        E_DataType.Values Get_DataType();
        string Get_FormatString();
        bool LeastSignificantByteFirst { get; }
        string Bytes_to_PHYS(byte[] b, UInt16 offset);
        byte[] PHYS_to_Bytes(string s);
        decimal Get_UpperLimit();
        decimal Get_LowerLimit();
    }

    /// <summary>
    /// The value buffers of a curve, map, value block, value, ASCII string or measurement matrix.
    /// </summary>
    public interface I_BASE_MAP
    {
        M_AXIS X { get; }
        M_AXIS Y { get; }
        M_FIXED_AXIS FIXED_X { get; }
        M_FIXED_AXIS FIXED_Y { get; }
        M_CELLS C { get; }
        UInt16 NumRows { get; }
        UInt16 NumCols { get; }
        byte MaxLength();
        string[] ToStrings();
    }
}
