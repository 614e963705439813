/*
 * Holds the one axis-points name from an AXIS_PTS_REF block. T_AXIS_DESCR.InitComponents looks
 * this name up in the module's axis-points dictionary and leaves O_AxisPts unset if the name is
 * not found.
 */
using System.Collections.Generic;
using ASAP2Lib;

namespace ASAP2Lib.Sections
{
    /*
    /begin AXIS_PTS_REF
    /end AXIS_PTS_REF
    */
    public class T_AXIS_PTS_REF : SectionBase
    {
        public T_AXIS_PTS_REF(KeyWords.Value v, List<string> items)
            : base(v, items)
        {
            ProcessParams<Fields>();
        }

        public enum Fields { F_AxisPoints }
        public string P_AxisPoints
        {
            get
            {
                return Params[(int)Fields.F_AxisPoints];
            }
        }
    }
}
