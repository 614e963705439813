/*
 * Wraps raw calibration memory as lists of physical-value strings and parses a few fixed-field A2L
 * sections. M_VECTOR holds a byte image of NumPoints elements and a cache of decoded strings.
 * M_AXIS and M_CELLS fill that cache through their section's Bytes_to_PHYS and encode edited
 * strings back through PHYS_to_Bytes. Callers write bytes with SetByteArray, which marks the cache
 * stale, then call RefreshPhysValues before reading PhysValues. M_FIXED_AXIS takes its points from
 * the axis parameters instead of memory, and the StringBuilderEx extensions search, trim and split
 * text.
 */
using System;
using System.Text;
using System.Xml.Serialization;
using System.Collections.Generic;
using ASAP2Lib.Sections;

namespace ASAP2Lib {
    //----------------------------------[ E_IndexMode ]-----------------------------------

    public class E_IndexMode {

        /// <summary>
        /// Every enum member below carries this prefix, and it is passed with each value to the
        /// Common conversion helpers.
        /// </summary>
        private const string Declaration_Prefix = "T_";

        public enum Values {
            T_ALTERNATE_CURVES ,
            T_ALTERNATE_WITH_X ,
            T_ALTERNATE_WITH_Y ,
            T_COLUMN_DIR       ,
            T_ROW_DIR
        }

        /// <summary>
        /// This is a static overload taking a Values member; it does not replace the instance
        /// ToString inherited from object.
        /// </summary>
        public static string ToString (Values k)  { return Common.EnumValueToString (k, Declaration_Prefix); }
        /// <summary>
        /// How an unknown string is handled is left to Common.StringToEnumValue.
        /// </summary>
        public static Values ToValue(string s)    { return Common.StringToEnumValue<Values>(s, Declaration_Prefix); }
    }

    //----------------------------------[ E_IndexOrder ]-----------------------------------

    public class E_IndexOrder {

        /// <summary>
        /// Same prefix convention as E_IndexMode.
        /// </summary>
        private const string Declaration_Prefix = "T_";

        public enum Values {
            T_INDEX_INCR,
            T_INDEX_DECR
        }

        public static string ToString(Values k) { return Common.EnumValueToString(k, Declaration_Prefix); }
        public static Values ToValue(string s)  { return Common.StringToEnumValue<Values>(s, Declaration_Prefix); }
    }

    //----------------------------------[ E_Type ]-----------------------------------

    public class E_Type {

        /// <summary>
        /// Same prefix convention; both conversions below go through the Common helpers with it.
        /// </summary>
        private const string Declaration_Prefix = "T_";

        public enum Values {
            T_ASCII,                       
            T_CURVE,
            T_MAP,
            T_CUBOID,
            T_CUBE_4,
            T_CUBE_5,
            T_VAL_BLK,
            T_VALUE
        };

        public static string ToString(Values k) { return Common.EnumValueToString(k, Declaration_Prefix); }
        public static Values ToValue(string s)  { return Common.StringToEnumValue<Values>(s, Declaration_Prefix); }
    }

    //-------------------------------- [ M_AXIS ] ------------------------------

    public class M_AXIS : M_VECTOR {

        /// <summary>
        /// Set from the description's input quantity by the section constructor only; the
        /// parameterless constructor leaves it null.
        /// </summary>
        public string VarName;

        /// <summary>
        /// All conversions go through this description's O_AxisPts object, so every member except
        /// the parameterless constructor needs it set.
        /// </summary>
        private T_AXIS_DESCR _section;

        public M_AXIS() {}

        /// <summary>
        /// Name, conversion, address and data type come from the referenced AXIS_PTS object, but
        /// the point count is the description's MaxAxisPoints. The byte buffer is sized from that
        /// count, so 8 points of a 2-byte type give 16 bytes.
        /// </summary>
        public M_AXIS(T_AXIS_DESCR s)
            : base(s.O_AxisPts.P_Name,
                    s.O_Conversion,
                    s.O_AxisPts.P_Address,
                    s.O_AxisPts.Get_RECORD_LAYOUT__DataType(),
                    s.P_MaxAxisPoints,
                    s.Get_FormatString(),
                    s.LeastSignificantByteFirst) {

            _section        = s;
            VarName         = s.P_InputQuantity;
        }

        public override void RefreshPhysValues() {

            // Keeps the cached strings until a SetByteArray call clears the flag, so repeated
            // reads do not decode again.
            if (_phys_values_updated) return;

            // The offset advances by one element size per point, so with a 4-byte type point 3 is
            // decoded from bytes 12 to 15.
            for (UInt16 start_index = 0, i = 0; i < NumPoints; start_index += DataType.Get_Size(), i++)
                _phys_values[i] = _section.O_AxisPts.Bytes_to_PHYS(_byte_array, start_index);

            // The base call sets the flag only after every point is decoded; without it each
            // refresh would decode the whole buffer again.
            base.RefreshPhysValues();
        }

        /// <summary>
        /// The output length follows the input array, not NumPoints. Each converted value is copied
        /// into its own element-size slot, so a conversion that returns fewer bytes leaves the rest
        /// of that slot zero.
        /// </summary>
        public override byte[] PhysValuesToByteArray(string[] phys_values) {

            int num_points;

            num_points = phys_values.Length;

            byte[] buff = new byte[num_points * DataType.Get_Size()];

            for (int i = 0; i < num_points; i++) {

                byte[] b = _section.O_AxisPts.PHYS_to_Bytes(phys_values[i]);

                Array.Copy(b,0, buff, i * DataType.Get_Size(), b.Length);
            }

            return buff;
        }

        public override byte[] PhysValueToByteArray(string phys_value) {
            // Single-value form of the conversion above, with no slot padding.
            return _section.O_AxisPts.PHYS_to_Bytes(phys_value);
        }

        public T_AXIS_DESCR CurrentSection { get { return _section; } }

        /// <summary>
        /// Both limits come straight from the axis description, cast to decimal.
        /// </summary>
        public decimal UpperLimit { get { return (decimal)_section.P_UpperLimit; } }
        
        public decimal LowerLimit { get { return (decimal)_section.P_LowerLimit; } }

        /// <summary>
        /// Derived from the description's format string by Common.GetDecimalPlaces.
        /// </summary>
        public byte DecimalPlaces { get { return Common.GetDecimalPlaces(_section.Get_FormatString()); } }

    }

    //-------------------------------- [ M_CELLS ] ------------------------------

    public class M_CELLS : M_VECTOR {

        /// <summary>
        /// Forces the text to exactly NumPoints characters. With NumPoints 5, "AB" gets three
        /// spaces to become "AB   ", and "ABCDEFG" is cut to "ABCDE".
        /// </summary>
        public string FixAsciiString(string s){

            string padding = "";

            var s_diff = s.Length - NumPoints;

            while (s_diff < 0){
                padding += " ";
                s_diff += 1;
            }

            s = s + padding;

            s = s.Substring(0, NumPoints);

            return s;
        }

        /// <summary>
        /// UTF-8 gives one byte per character only for ASCII text, so the byte count matches
        /// NumPoints only when the string has no other characters.
        /// </summary>
        public byte[] GetAsciiBytes(string s_phys) {

            s_phys = FixAsciiString(s_phys);

            return Encoding.UTF8.GetBytes(s_phys);
        }

        /// <summary>
        /// Held through the interface, so one cell type serves any section that supplies name,
        /// unit, address, data type and conversions.
        /// </summary>
        private ISectionPhys _section;

        public M_CELLS() {}

        /// <summary>
        /// The point count comes from the caller, not the section, and it sets the buffer size.
        /// </summary>
        public M_CELLS(ISectionPhys s, UInt16 p_num_values)
            : base(s.Get_Name(), s.Get_Unit(), s.Get_Address(), s.Get_DataType(), p_num_values, s.Get_FormatString(), s.LeastSignificantByteFirst) {
            
            _section = s;
        }

        public override void RefreshPhysValues() {

            if (_phys_values_updated) return;

            // Same per-element decoding walk as M_AXIS, but through the section itself.
            for (UInt16 start_index = 0, i = 0; i < NumPoints; start_index += DataType.Get_Size(), i++)
                _phys_values[i] = _section.Bytes_to_PHYS(_byte_array, start_index);

            base.RefreshPhysValues();
        }

        /// <summary>
        /// Same slot layout as M_AXIS.PhysValuesToByteArray: the length follows the input, and each
        /// value sits at index times element size.
        /// </summary>
        public override byte[] PhysValuesToByteArray(string[] phys_values) {

            int num_points;

            num_points = phys_values.Length;

            byte[] buff = new byte[num_points * DataType.Get_Size()];

            for (int i = 0; i < num_points; i++) {
              
                byte[] b = _section.PHYS_to_Bytes(phys_values[i]);
              
                Array.Copy(b, 0, buff, i * DataType.Get_Size(), b.Length);
            }

            return buff;
        }

        public override byte[] PhysValueToByteArray(string phys_value) {
            return _section.PHYS_to_Bytes(phys_value);
        }

        public ISectionPhys CurrentSection { get { return _section; } }

    }

    //-------------------------------- [ M_FIXED_AXIS ] ------------------------------

    public class M_FIXED_AXIS {

        /// <summary>
        /// No byte buffer here; the values come from the axis parameters, not from memory.
        /// </summary>
        T_AXIS_DESCR      _section;
        T_FIX_AXIS_PAR_DIST _fap;
        string[]            _phys_values;

        public M_FIXED_AXIS() {}

        public M_FIXED_AXIS(T_AXIS_DESCR s) {

            _section       = s;
            // Null when the description has no FIX_AXIS_PAR_DIST parameter.
            _fap           = s.GetParam_FIX_AXIS_PAR_DIST();
            // FIX_AXIS_PAR and FIX_AXIS_PAR_LIST are not read, so an axis given that way has no points.
            _phys_values   = _fap == null ? new string[0] : _fap.Get_PHYS_Values(_section.Get_FORMAT__FormatString());
        }

        /// <summary>
        /// Constant, whatever the section.
        /// </summary>
        public string Title { get { return "Fix Axis"; } }

        public T_AXIS_DESCR CurrentSection { get { return _section; } }

        /// <summary>
        /// Reads the parameter's point count. It is 0 when the parameter is absent, which matches
        /// the empty value array.
        /// </summary>
        public UInt16 NumPoints { get { return _fap == null ? (UInt16)0 : _fap.P_Numberapo; } }

        public decimal UpperLimit { get { return (decimal)_section.P_UpperLimit; } }
        
        public decimal LowerLimit { get { return (decimal)_section.P_LowerLimit; } }
        
        public byte DecimalPlaces { get { return Common.GetDecimalPlaces(_section.Get_FormatString()); } }

    }

    //-------------------------------- [ M_VECTOR ] ------------------------------

    public abstract class M_VECTOR {

        /// <summary>
        /// Raw memory image, NumPoints times the element size long. It is allocated once in the
        /// constructors and never resized.
        /// </summary>
        protected Byte[] _byte_array;
        protected string[] _phys_values;
        /// <summary>
        /// True only after RefreshPhysValues has run. Every SetByteArray overload that writes
        /// resets it, so a refresh is needed after each write.
        /// </summary>
        protected Boolean _phys_values_updated;

        /// <summary>
        /// Returns the cached array itself, holding the strings from the last refresh; entries stay
        /// null until the first one.
        /// </summary>
        public string[]        PhysValues { get { return _phys_values; } }
        public E_DataType      DataType;
        public UInt32          StartAddress;    
        public UInt16          NumPoints;       
        public String          Name;
        public String          Unit;
        /// <summary>
        /// Rebuilt on each read, so later changes to Name or Unit show up at once.
        /// </summary>
        public String          Title { get { return BuildTitle(Name); } }

        public string BuildTitle(string custom_name) {
            
            // A blank unit gives the bare name. Otherwise the unit is added in brackets, so name
            // "N" with unit "rpm" gives "N [rpm]".
            if (Unit.Trim().Length == 0) return custom_name;
            
            return custom_name + " [" + Unit + "]";
        }

        /// <summary>
        /// Only the parameterless constructor keeps this default; the others overwrite it with the
        /// format string they are given.
        /// </summary>
        public string FormatString = Common.default_display_format;

        public M_VECTOR() { }

        /// <summary>
        /// Takes the unit from a conversion method and is used by M_AXIS.
        /// </summary>
        public M_VECTOR(string p_name, T_COMPU_METHOD p_conversion, UInt32 p_start_addr, E_DataType.Values p_data_type, UInt16 p_num_points, string p_formatstring, bool p_least_significant_byte_first) {

            FormatString = Common.default_display_format;

            Name = p_name;

            // Without a conversion method the unit is empty, so BuildTitle returns the bare name.
            if (p_conversion == null) Unit = "";
            else   Unit = p_conversion.P_Unit;

            StartAddress = p_start_addr;

            DataType = new E_DataType(p_data_type, p_least_significant_byte_first);

            NumPoints = p_num_points;

            FormatString = p_formatstring;

            // Both buffers are sized here. For example, 10 points of a 4-byte type give 40 bytes
            // and 10 string slots.
            _byte_array  = new byte[NumPoints * DataType.Get_Size()];
            _phys_values = new string[NumPoints];

            _phys_values_updated = false;
        }

        /// <summary>
        /// Takes the unit as text and is used by M_CELLS.
        /// </summary>
        public M_VECTOR(string p_name, string p_unit, UInt32 p_start_addr, E_DataType.Values p_data_type, UInt16 p_num_points, string p_formatstring, bool p_least_significant_byte_first) {

            FormatString = Common.default_display_format;

            Name = p_name;

            Unit = p_unit;
            
            StartAddress = p_start_addr;

            DataType = new E_DataType(p_data_type, p_least_significant_byte_first);

            NumPoints = p_num_points;

            FormatString = p_formatstring;

            _byte_array = new byte[NumPoints * DataType.Get_Size()];
            _phys_values = new string[NumPoints];

            _phys_values_updated = false;
        }

        public void SetByteArray(byte b, UInt16 dest_index) {

            // An index past the buffer is ignored silently, and the cache flag is left unchanged.
            if (dest_index >= _byte_array.Length) return;

            _byte_array[dest_index] = b;

            _phys_values_updated = false;
        }

        public void SetByteArray(Byte[] b) {
            // A longer array is ignored. A shorter one overwrites only the start, and the
            // remaining bytes keep their old values.
            if (b.Length > _byte_array.Length) return;
            b.CopyTo(_byte_array, 0);
            _phys_values_updated = false;
        }

        public void SetByteArray(Byte[] b, UInt16 dest_index) {

            // The copy is all or nothing. With an 8-byte buffer, 3 bytes at index 6 would end at
            // 9, so nothing is written.
            if (dest_index + b.Length > _byte_array.Length) return;

            b.CopyTo(_byte_array, dest_index);

            _phys_values_updated = false;
        }

        public void SetByteArray(Byte[] b, UInt16 dest_index, UInt16 len) {

            // Only the first len bytes of b are copied, and both the destination range and the
            // source length must fit.
            if (dest_index + len > _byte_array.Length) return;

            if (len > b.Length) return;

            Array.Copy(b, 0, _byte_array, dest_index, len);

            _phys_values_updated = false;
        }

        /// <summary>
        /// Only marks the cache valid. Subclasses decode their points first and then call this.
        /// </summary>
        public virtual void RefreshPhysValues() {

            _phys_values_updated = true;
        }

        /// <summary>
        /// Needs a prior refresh, because the entries are null until then. The result is cast to
        /// byte, so lengths over 255 wrap.
        /// </summary>
        public byte MaxLength() {

            byte max_len = (byte)0;

            foreach (string s in _phys_values) {
                if (max_len < s.Length) max_len = (byte)s.Length;
            }

            return max_len;
        }
 
        /// <summary>
        /// The base returns empty arrays; M_AXIS and M_CELLS override both methods with real
        /// conversions.
        /// </summary>
        public virtual byte[] PhysValuesToByteArray(string[] phys_values) {
            return (new byte[0]);
        }

        public virtual byte[] PhysValueToByteArray(string phys_value) {
            return (new byte[0]);
        }
    }

    //--------------------------[ StringBuilderEx ]----------------------------

    /// <summary>
    /// A set of extension methods for the StringBuilder class.
    /// </summary>
    public static class StringBuilderEx {

        #region SubString of StringBuilder class
        /// <summary>
        /// Gets the substring starting from the position
        /// </summary>
        /// <param name="sb">StringBuilder</param>
        /// <param name="startIndex">Start position of the substring</param>
        /// <returns>A new substring</returns>
        public static string SubString(this StringBuilder sb, int startIndex) {
            // A startIndex equal to Length gives an empty string.
            return (sb.ToString(startIndex, sb.Length - startIndex));
        }

        /// <summary>
        /// Returns a substring of StringBuilder content.
        /// </summary>
        /// <param name="sb"></param>
        /// <param name="startIndex">The starting point of the substring.</param>
        /// <param name="length">The length of the substring.</param>
        /// <returns>Substring.</returns>
        public static string SubString(this StringBuilder sb, int startIndex, int length) {
            return (sb.ToString(startIndex, length));
        }
        #endregion

        #region Trim function of StringBuilder class
        /// <summary>
        /// Removes spaces from the beginning and end of a StringBuilder object.
        /// </summary>
        /// <param name="sb">StringBuilder</param>
        public static StringBuilder Trim(this StringBuilder sb) {
            if (sb.Length > 0) {
                int index;
                int length = sb.Length;

                index = 0;

                // Find the last of any space at the front
                // Look for a normal space instead of any kind of whitespace
                while (index < length && sb[index] == ' ') index++;

                // Remove the spaces at the front
                if (index > 0) {
                    sb.Remove(0, index);
                    // Length is read again because the front removal shortened the builder, and
                    // the end scan below depends on it. An all-space builder is emptied here, and
                    // the end scan then does nothing.
                    length = sb.Length;
                }

                // Find the index of the character after the last character before the end of whitespace at the end
                index = length - 1;
                while (index > -1 && sb[index] == ' ') index--;

                // Finally remove the characters at the end that are whitespace
                if (index < length - 1)
                    sb.Remove(index + 1, length - (index + 1));
            }
            // The same instance is changed in place and returned, so calls can be chained.
            return sb;
        }
        #endregion

        #region IndexOf function of StringBuilder class
        /// <summary>
        /// Found the position of the pasted character and return its position <br/>
        /// NOTE: if the character is not found, -1 will returned
        /// </summary>
        /// <param name="sb">StringBuilder</param>
        /// <param name="value">Character</param>
        /// <returns>The index position of the value. The method returns -1 if the value is not found.</returns>
        public static int IndexOf(this StringBuilder sb, char value) {
            return IndexOf(sb, value, 0);
        }

        /// <summary>
        /// Found the position of the pasted character and return its position <br/>
        /// NOTE: if the character is not found, -1 will returned
        /// </summary>
        /// <param name="sb">StringBuilder</param>
        /// <param name="value">Character</param>
        /// <param name="startIndex">Start position of the process</param>
        /// <returns>The index position of the value. The method returns -1 if the value is not found.</returns>
        public static int IndexOf(this StringBuilder sb, char value, int startIndex) {
    
            // A startIndex at or past Length skips the loop and returns -1.
            for (int i = startIndex; i < sb.Length; i++) {
    
                char c = sb[i];

                if (c == value)
                    return i;
            }
            return -1;
        }

        /// <summary>
        /// Found the position of the pasted substring and return its position <br/>
        /// NOTE: if the substring is not found, -1 will returned
        /// </summary>
        /// <param name="sb">StringBuilder</param>
        /// <param name="value">Substring</param>
        /// <returns>The index position of the value. The method returns -1 if the value is not found.</returns>
        public static int IndexOf(this StringBuilder sb, string value) {
            return IndexOf(sb, value, 0);
        }	

        /// <summary>
        /// Found the position of the pasted substring and return its position <br/>
        /// NOTE: if the substring is not found, -1 will returned
        /// </summary>
        /// <param name="sb">StringBuilder</param>
        /// <param name="value">Substring</param>
        /// <param name="startIndex">Start position of the process</param>
        /// <returns>The index position of the value. The method returns -1 if the value is not found.</returns>
        public static int IndexOf(this StringBuilder sb, string value, int startIndex) {

            // The bound keeps sb[i + index] in range. With 10 characters and a 3-character value,
            // the last start tried is 7. Comparison is ordinal and case-sensitive.
            for (int i = startIndex, maxSearchLength = (sb.Length - value.Length + 1); i < maxSearchLength; ++i) {

                if (sb[i] == value[0]) {	
                    int index = 1;

                    while ((index < value.Length) && (sb[i + index] == value[index]))
                        ++index; 

                    if (index == value.Length)
                        return i;
                }
            } // for
            return -1;
        } // IndexOf()
        #endregion   
     
        #region Other functions of StringBuilder class
        // Find a substring which must be a whole word and return the index.
        // Return -1 if not found.
        // Added because the .NET Framework doesn't have this implemented in the StringBuilder class.
        public static Int32 FindWholeWord(this StringBuilder text, string value, int startindex) {

            // Each hit is checked for a spacer on both sides. If either side fails, the search
            // restarts one character later, so overlapping occurrences are also tried.
            int idx = IndexOf(text, value, startindex);

            while (idx != -1) {
                // Check if the word is surounded by non-alphanumeric characters
                
                bool leftOk = false;
                
                // The start of the text counts as a valid left boundary.
                if (idx - 1 >= 0) {
                     leftOk = (Common.IsSpacer(text[idx - 1]));
                } else {
                    leftOk = true;
                }
  
                bool rightOk = false;

                // The end of the text counts as a valid right boundary.
                if (idx + value.Length < text.Length) {
                    if (Common.IsSpacer(text[idx + value.Length])) {
                        rightOk = true;
                    }
                } else {
                    rightOk = true;
                }

                if (leftOk && rightOk) {
                    return (idx);
                } else {
                    idx = IndexOf(text, value, idx + 1);
                }
             }
            
            return -1;
        }

        /// <summary>
        /// Skips spacers from pos and reads up to the next spacer. The builder is indexed without
        /// length checks, so a spacer must follow the word.
        /// </summary>
        public static string GetWordAfter(this StringBuilder text, ref int pos) {
            
			// Skip spaces in front
            while (Common.IsSpacer(text[pos])) {
               pos += 1;
            }
 
            int p2 = pos;
            while (!Common.IsSpacer(text[p2])) {
                p2 += 1;
            }

            // Example: a word in positions 2 and 3 with a spacer at 4 gives p2 = 4, so
            // SubString(2, 2). Afterwards pos points just past that spacer.
            string result = text.SubString(pos, p2 - pos);

			// Skip to the next word
            pos = p2 + 1;
            
            return result;
        }

        /// <summary>
        /// Mirror of GetWordAfter that scans backwards, so a spacer must come before the word.
        /// </summary>
        public static string GetWordBefore(this StringBuilder text, ref int pos) {
            
            // Skip spaces in front
            while (Common.IsSpacer(text[pos])) {
               pos -= 1;
            }
 
            int p2 = pos;
            while (!Common.IsSpacer(text[p2])) {
                p2 -= 1;
            }

            // Example: pos 7 with the word in positions 5 to 7 and a spacer at 4 gives p2 = 4, so
            // SubString(5, 3). pos then ends one before that spacer.
            string result = text.SubString(p2 + 1, pos - p2);

            // Skip to the previous word
            pos = p2 - 1;
            
            return result;
        }
       #endregion
    }

    namespace Sections {

        /// <summary>
        /// Keyword-only section: the base constructor is called and no parameters are processed.
        /// </summary>
        public class T_READ_ONLY : SectionBase {

            public T_READ_ONLY(KeyWords.Value v, List<string> items)
                : base(v, items) {
            }
        }

        //-------------------- [ ... ] -------------------------

        public class T_ALIGNMENT_BYTE : SectionBase {

            public T_ALIGNMENT_BYTE(KeyWords.Value v, List<string> items)
                : base(v, items) {
                // Runs after the base constructor. The properties read Params by Fields ordinal,
                // so the enum order is the order of the values.
                ProcessParams<Fields>();
            }

            /// <summary>
            /// Converted on every read, not cached.
            /// </summary>
            public UInt16 P_AlignmentBorder { get { return Convert.ToUInt16(Params[(int)Fields.F_AlignmentBorder]); } }

            public enum Fields {
                F_AlignmentBorder
            }
        }

        //-------------------- [ ... ] -------------------------

        public class T_ALIGNMENT_FLOAT32_IEEE : SectionBase {

            public T_ALIGNMENT_FLOAT32_IEEE(KeyWords.Value v, List<string> items)
                : base(v, items) {
                // Same single-parameter pattern as T_ALIGNMENT_BYTE.
                ProcessParams<Fields>();
            }

            public UInt16 P_AlignmentBorder { get { return Convert.ToUInt16(Params[(int)Fields.F_AlignmentBorder]); } }

            public enum Fields {
                F_AlignmentBorder
            }
        }

        //-------------------- [ ... ] -------------------------

        public class T_ALIGNMENT_FLOAT64_IEEE : SectionBase {

            public T_ALIGNMENT_FLOAT64_IEEE(KeyWords.Value v, List<string> items)
                : base(v, items) {
                // Same single-parameter pattern as T_ALIGNMENT_BYTE.
                ProcessParams<Fields>();
            }

            public UInt16 P_AlignmentBorder { get { return Convert.ToUInt16(Params[(int)Fields.F_AlignmentBorder]); } }

            public enum Fields {
                F_AlignmentBorder
            }
        }

        //-------------------- [ ... ] -------------------------

        public class T_ALIGNMENT_INT64 : SectionBase {

            public T_ALIGNMENT_INT64(KeyWords.Value v, List<string> items)
                : base(v, items) {
                // Same single-parameter pattern as T_ALIGNMENT_BYTE.
                ProcessParams<Fields>();
            }

            public UInt16 P_AlignmentBorder { get { return Convert.ToUInt16(Params[(int)Fields.F_AlignmentBorder]); } }

            public enum Fields {
                F_AlignmentBorder
            }
        }

        //-------------------- [ ... ] -------------------------

        public class T_ALIGNMENT_LONG : SectionBase {

            public T_ALIGNMENT_LONG(KeyWords.Value v, List<string> items)
                : base(v, items) {
                // Same single-parameter pattern as T_ALIGNMENT_BYTE.
                ProcessParams<Fields>();
            }

            public UInt16 P_AlignmentBorder { get { return Convert.ToUInt16(Params[(int)Fields.F_AlignmentBorder]); } }

            public enum Fields {
                F_AlignmentBorder
            }
        }

        //-------------------- [ ... ] -------------------------

        public class T_ALIGNMENT_WORD : SectionBase {

            public T_ALIGNMENT_WORD(KeyWords.Value v, List<string> items)
                : base(v, items) {
                // Same single-parameter pattern as T_ALIGNMENT_BYTE.
                ProcessParams<Fields>();
            }

            public UInt16 P_AlignmentBorder { get { return Convert.ToUInt16(Params[(int)Fields.F_AlignmentBorder]); } }

            public enum Fields {
                F_AlignmentBorder
            }
        }

        //-------------------- [ ... ] -------------------------

        public class T_ASAP2_VERSION : SectionBase {

            public T_ASAP2_VERSION(KeyWords.Value v, List<string> items)
                : base(v, items) {
                ProcessParams<Fields>();
            }

            /// <summary>
            /// The version number is the first value and the upgrade number the second, following
            /// the Fields order below.
            /// </summary>
            public UInt16 P_VersionNo { get { return Convert.ToUInt16(Params[(int)Fields.F_VersionNo]); } }
            public UInt16 P_UpgradeNo { get { return Convert.ToUInt16(Params[(int)Fields.F_UpgradeNo]); } }

            public override string ToString() {
                // Example: version 1 and upgrade 71 give "ASAP VERSION 1.71". The upgrade number
                // is not zero-padded, so 6 gives "1.6".
                return "" + "ASAP VERSION " + P_VersionNo.ToString() + "." + P_UpgradeNo.ToString();
            }

            public enum Fields {
                F_VersionNo,
                F_UpgradeNo
            }
        }
    }
}
