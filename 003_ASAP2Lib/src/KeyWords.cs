/*
 * Maps keyword text to members of the Value enum by position. During type initialization,
 * _gen_asap2_key_words walks the enum, skips __NOT_VALID__, strips the KEY_ prefix from each name
 * and stores the rest in a list. GetValue finds text in that list and casts its index back to
 * Value. This works because the other members carry the implicit values 0, 1, 2 and so on in
 * declaration order, and Enum.GetValues returns them in that order, with -1 sorted last as an
 * unsigned value. GetString builds a prefixed name for a type T in the same KEY_ form.
 */
using System.Collections.Generic;

namespace ASAP2Lib
{
    public static class KeyWords
    {
        /// <summary>
        /// Block delimiter words, kept outside the Value enum and so never returned by GetValue.
        /// </summary>
        public const string STR_BEGIN = "/begin";
        public const string STR_END    = "/end";

        /// <summary>
        /// Four-character prefix shared by every Value member except __NOT_VALID__. Stripping it
        /// gives the keyword text; e.g. KEY_CHARACTERISTIC gives CHARACTERISTIC and KEY__A2L_FILE
        /// gives _A2L_FILE.
        /// </summary>
        private const string _PREFIX = "KEY_";

        public enum Value
        {
            /// <summary>
            /// Returned by GetValue for unknown text; its explicit -1 keeps it out of the 0-based
            /// numbering that the list index relies on.
            /// </summary>
            __NOT_VALID__ = -1,
            /// <summary>
            /// Members from here on take the values 0, 1, 2 and so on in order, matching their
            /// index in _asap2_key_words. Giving any of them an explicit value would make GetValue
            /// cast an index to the wrong member.
            /// </summary>
            KEY__A2L_FILE,
            KEY_A2ML,
            KEY_A2ML_VERSION,
            KEY_ADDR_EPK,
            KEY_ALIGNMENT_BYTE,
            KEY_ALIGNMENT_FLOAT32_IEEE,
            KEY_ALIGNMENT_FLOAT64_IEEE,
            KEY_ALIGNMENT_INT64,
            KEY_ALIGNMENT_LONG,
            KEY_ALIGNMENT_WORD,
            KEY_ANNOTATION,
            KEY_ANNOTATION_LABEL,
            KEY_ANNOTATION_ORIGIN,
            KEY_ANNOTATION_TEXT,
            KEY_ARRAY_SIZE,
            KEY_ASAP2_VERSION,
            KEY_AXIS_DESCR,
            KEY_AXIS_PTS,
            KEY_AXIS_PTS_REF,
            KEY_AXIS_PTS_X,
            KEY_AXIS_PTS_Y,
            KEY_AXIS_PTS_Z,
            KEY_AXIS_PTS_4,
            KEY_AXIS_PTS_5,
            KEY_AXIS_RESCALE_X,
            KEY_AXIS_RESCALE_Y,
            KEY_AXIS_RESCALE_Z,
            KEY_AXIS_RESCALE_4,
            KEY_AXIS_RESCALE_5,
            KEY_BIT_MASK,
            KEY_BIT_OPERATION,
            KEY_BYTE_ORDER,
            KEY_CALIBRATION_ACCESS,
            KEY_CALIBRATION_HANDLE,
            KEY_CALIBRATION_HANDLE_TEXT,
            KEY_CALIBRATION_METHOD,
            KEY_CHARACTERISTIC,
            KEY_COEFFS,
            KEY_COEFFS_LINEAR,
            KEY_COMPARISON_QUANTITY,
            KEY_COMPU_METHOD,
            KEY_COMPU_TAB,
            KEY_COMPU_TAB_REF,
            KEY_COMPU_VTAB,
            KEY_COMPU_VTAB_RANGE,
            KEY_CPU_TYPE,
            KEY_CURVE_AXIS_REF,
            KEY_CUSTOMER,
            KEY_CUSTOMER_NO,
            KEY_DATA_SIZE,
            KEY_DEF_CHARACTERISTIC,
            KEY_DEFAULT_VALUE,
            KEY_DEFAULT_VALUE_NUMERIC,
            KEY_DEPENDENT_CHARACTERISTIC,
            KEY_DEPOSIT,
            KEY_DISCRETE,
            KEY_DISPLAY_IDENTIFIER,
            KEY_DIST_OP_X,
            KEY_DIST_OP_Y,
            KEY_DIST_OP_Z,
            KEY_DIST_OP_4,
            KEY_DIST_OP_5,
            KEY_ECU,
            KEY_ECU_ADDRESS,
            KEY_ECU_ADDRESS_EXTENSION,
            KEY_ECU_CALIBRATION_OFFSET,
            KEY_EPK,
            KEY_ERROR_MASK,
            KEY_EXTENDED_LIMITS,
            KEY_FIX_AXIS_PAR,
            KEY_FIX_AXIS_PAR_DIST,
            KEY_FIX_AXIS_PAR_LIST,
            KEY_FIX_NO_AXIS_PTS_X,
            KEY_FIX_NO_AXIS_PTS_Y,
            KEY_FIX_NO_AXIS_PTS_Z,
            KEY_FIX_NO_AXIS_PTS_4,
            KEY_FIX_NO_AXIS_PTS_5,
            KEY_FNC_VALUES,
            KEY_FORMAT,
            KEY_FORMULA,
            KEY_FORMULA_INV,
            KEY_FRAME,
            KEY_FRAME_MEASUREMENT,
            KEY_FUNCTION,
            KEY_FUNCTION_LIST,
            KEY_FUNCTION_VERSION,
            KEY_GROUP,
            KEY_GUARD_RAILS,
            KEY_HEADER,
            KEY_IDENTIFICATION,
            KEY_IF_DATA,
            KEY_IN_MEASUREMENT,
            KEY_LAYOUT,
            KEY_LEFT_SHIFT,
            KEY_LOC_MEASUREMENT,
            KEY_MAP_LIST,
            KEY_MATRIX_DIM,
            KEY_MAX_GRAD,
            KEY_MAX_REFRESH,
            KEY_MEASUREMENT,
            KEY_MEMORY_LAYOUT,
            KEY_MEMORY_SEGMENT,
            KEY_MOD_COMMON,
            KEY_MOD_PAR,
            KEY_MODULE,
            KEY_MONOTONY,
            KEY_NO_AXIS_PTS_X,
            KEY_NO_AXIS_PTS_Y,
            KEY_NO_AXIS_PTS_Z,
            KEY_NO_AXIS_PTS_4,
            KEY_NO_AXIS_PTS_5,
            KEY_NO_OF_INTERFACES,
            KEY_NO_RESCALE_X,
            KEY_NO_RESCALE_Y,
            KEY_NO_RESCALE_Z,
            KEY_NO_RESCALE_4,
            KEY_NO_RESCALE_5,
            KEY_NUMBER,
            KEY_OFFSET_X,
            KEY_OFFSET_Y,
            KEY_OFFSET_Z,
            KEY_OFFSET_4,
            KEY_OFFSET_5,
            KEY_OUT_MEASUREMENT,
            KEY_PHONE_NO,
            KEY_PHYS_UNIT,
            KEY_PROJECT,
            KEY_PROJECT_NO,
            KEY_READ_ONLY,
            KEY_READ_WRITE,
            KEY_RECORD_LAYOUT,
            KEY_REF_CHARACTERISTIC,
            KEY_REF_GROUP,
            KEY_REF_MEASUREMENT,
            KEY_REF_MEMORY_SEGMENT,
            KEY_REF_UNIT,
            KEY_RESERVED,
            KEY_RIGHT_SHIFT,
            KEY_RIP_ADDR_W,
            KEY_RIP_ADDR_X,
            KEY_RIP_ADDR_Y,
            KEY_RIP_ADDR_Z,
            KEY_RIP_ADDR_4,
            KEY_RIP_ADDR_5,
            KEY_ROOT,
            KEY_SHIFT_OP_X,
            KEY_SHIFT_OP_Y,
            KEY_SHIFT_OP_Z,
            KEY_SHIFT_OP_4,
            KEY_SHIFT_OP_5,
            KEY_SIGN_EXTEND,
            KEY_SI_EXPONENTS,
            KEY_SRC_ADDR_X,
            KEY_SRC_ADDR_Y,
            KEY_SRC_ADDR_Z,
            KEY_SRC_ADDR_4,
            KEY_SRC_ADDR_5,
            KEY_STATIC_RECORD_LAYOUT,
            KEY_STATUS_STRING_REF,
            KEY_STEP_SIZE,
            KEY_SUB_FUNCTION,
            KEY_SUB_GROUP,
            KEY_SUPPLIER,
            KEY_SYMBOL_LINK,
            KEY_SYSTEM_CONSTANT,
            KEY_S_REC_LAYOUT,
            KEY_UNIT,
            KEY_UNIT_CONVERSION,
            KEY_USER,
            KEY_USER_RIGHTS,
            KEY_VAR_ADDRESS,
            KEY_VAR_CHARACTERISTIC,
            KEY_VAR_CRITERION,
            KEY_VAR_FORBIDDEN_COMB,
            KEY_VAR_MEASUREMENT,
            KEY_VAR_NAMING,
            KEY_VAR_SELECTION_CHARACTERISTIC,
            KEY_VAR_SEPARATOR,
            KEY_VARIANT_CODING,
            KEY_VERSION,
            KEY_VIRTUAL,
            KEY_VIRTUAL_CHARACTERISTIC,
        }

        /// <summary>
        /// Length of KEY_, which is 4, for callers that strip the prefix themselves.
        /// </summary>
        public static int PrefixLength = _PREFIX.Length;

        /// <summary>
        /// Built once during type initialization; it reads only the constant _PREFIX, so the order
        /// of the static fields does not affect it.
        /// </summary>
        static List<string> _asap2_key_words = _gen_asap2_key_words();

        static List<string> _gen_asap2_key_words()
        {   List<string> l = new List<string>();

            foreach(Value v in System.Enum.GetValues(typeof(Value)))
            {   if(v == Value.__NOT_VALID__) continue; // ignore this key word
                // Remove drops the first four characters without checking that they spell KEY_.
                l.Add(v.ToString().Remove(0, _PREFIX.Length));
            }

            return l;
        }

        /// <summary>
        /// Exact, case-sensitive linear search; e.g. ECU returns Value.KEY_ECU, while ecu returns
        /// __NOT_VALID__.
        /// </summary>
        public static Value GetValue(string key_word_text)
        {   for(int i = 0; i < _asap2_key_words.Count; i++)
                if (_asap2_key_words[i] == key_word_text)
                    return (Value)i;
            return Value.__NOT_VALID__;  /** No valid key word **/
        }

        public static string GetString<T>()
        {
            // Drops as many leading characters of T's full type name, as Type.ToString gives it,
            // as SectionHelper.CommonPrefix has. It then puts KEY_ in front, giving text shaped
            // like a Value member name.
            return _PREFIX + typeof(T).ToString().Remove(0, SectionHelper.CommonPrefix.Length);
        }
    }
}
