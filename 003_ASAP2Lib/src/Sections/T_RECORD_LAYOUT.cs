/*
 * Wraps a record layout section whose leading item becomes its name, with typed getters for its
 * FNC_VALUES, AXIS_PTS_X/Y and NO_AXIS_PTS_X/Y children. Get_DataStructure_KeyWord_String returns
 * the class keyword of the first of those children present. Get_DataType takes the data type from
 * whichever child sits first in SubSections, and Get_DataType_Size turns that type into a byte
 * size.
 */
using System;
using System.Collections.Generic;

namespace ASAP2Lib.Sections
{
    public class T_RECORD_LAYOUT : SectionBase
    {
        public enum Fields
        {
            F_Name,
        };

        public T_RECORD_LAYOUT(KeyWords.Value v, List<string> items) : base(v, items)
        {
            // Fills Params in the order of Fields, so index 0 holds the layout name read by
            // P_Name.
            ProcessParams<Fields>();
        }

        public string P_Name { get => Params[(int)Fields.F_Name]; }

        public T_FNC_VALUES GetParam_FNC_VALUES() { return GetParam<T_FNC_VALUES>(); }
        public T_AXIS_PTS_X GetParam_AXIS_PTS_X() { return GetParam<T_AXIS_PTS_X>(); }
        public T_AXIS_PTS_Y GetParam_AXIS_PTS_Y() { return GetParam<T_AXIS_PTS_Y>(); }
        public T_NO_AXIS_PTS_X GetParam_NO_AXIS_PTS_X() { return GetParam<T_NO_AXIS_PTS_X>(); }
        public T_NO_AXIS_PTS_Y GetParam_NO_AXIS_PTS_Y() { return GetParam<T_NO_AXIS_PTS_Y>(); }

        public void InitComponents(T_MODULE m)
        {
            var sub_sections = SubSections;
        }

        /// <summary>
        /// Probes the children in a fixed priority of FNC_VALUES, AXIS_PTS_X, AXIS_PTS_Y,
        /// NO_AXIS_PTS_X, NO_AXIS_PTS_Y and returns the keyword of the first non-null one, so a
        /// layout holding both AXIS_PTS_X and NO_AXIS_PTS_X yields AXIS_PTS_X's keyword; an empty
        /// string means none was found.
        /// </summary>
        public string Get_DataStructure_KeyWord_String()
        {
            var p_fnc_vals = GetParam_FNC_VALUES();
            if (p_fnc_vals != null)
            {
                return p_fnc_vals.GetClassTypeKeyWord();
            }

            var axis_pts_x = GetParam_AXIS_PTS_X();
            if (axis_pts_x != null)
            {
                return axis_pts_x.GetClassTypeKeyWord();
            }

            var axis_pts_y = GetParam_AXIS_PTS_Y();
            if (axis_pts_y != null)
            {
                return axis_pts_y.GetClassTypeKeyWord();
            }

            var no_axis_pts_x = GetParam_NO_AXIS_PTS_X();
            if (no_axis_pts_x != null)
            {
                return no_axis_pts_x.GetClassTypeKeyWord();
            }

            var no_axis_pts_y = GetParam_NO_AXIS_PTS_Y();
            if (no_axis_pts_y != null)
            {
                return no_axis_pts_y.GetClassTypeKeyWord();
            }

            return "";
        }

        public E_DataType.Values Get_DataType()
        {
            // F_Name is 0, so this reads the keyword of the first child section, and that child
            // alone decides which getter supplies the type.
            var kw_v = SubSections[(int)Fields.F_Name].KeyWordValue;
            KeyWords.Value kw = kw_v;
            
            E_DataType.Values result;
            if (kw == KeyWords.Value.KEY_FNC_VALUES)
            {
                result = GetParam_FNC_VALUES().P_DataType;
            }
            else if (kw == KeyWords.Value.KEY_AXIS_PTS_X)
            {
                result = GetParam_AXIS_PTS_X().P_DataType;
            }
            else if (kw == KeyWords.Value.KEY_AXIS_PTS_Y)
            {
                result = GetParam_AXIS_PTS_Y().P_DataType;
            }
            else if (kw == KeyWords.Value.KEY_NO_AXIS_PTS_X)
            {
                result = GetParam_NO_AXIS_PTS_X().P_DataType;
            }
            else if (kw == KeyWords.Value.KEY_NO_AXIS_PTS_Y)
            {
                result = GetParam_NO_AXIS_PTS_Y().P_DataType;
            }
            else
            {
                // A first child outside the five data-structure keywords ends the lookup with an
                // exception rather than a default type.
                throw new Exception("Incorrect child");
            }
            
            return result;
        }

        public byte Get_DataType_Size()
        {
            var type = Get_DataType();
            var d = new E_DataType(type);
            return d.Get_Size();
        }
    };
}
