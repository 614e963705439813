/*
 * Converts values between their raw numeric form and physical text according to the conversion
 * type stored in the section's parameters. FLOAT_Value_to_PHYS maps a raw number forward to a
 * formatted string, while PHYS_to_INT_Value and PHYS_to_FLOAT_Value parse a physical string and
 * map it back. Each of them switches on P_ConversionType and fetches its coefficient sub-section
 * through GetParam on every call. Verbal-table conversions need InitComponents to have been called
 * with the module first, which resolves the referenced table by name into O_VTAB; without it those
 * branches return their starting value.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace ASAP2Lib.Sections
{
    public class T_COMPU_METHOD : SectionBase
    {
        public const string NO_COMPU_METHOD_STR = "NO_COMPU_METHOD";

        public enum Fields : int
        {
            F_Name = 0,
            F_LongIdentifier = 1,
            F_ConversionType = 2,
            F_Format = 3,
            F_Unit = 4,
        }

        /// <summary>
        /// Set by InitComponents for T_TAB_NOINTP methods and null otherwise; the table branches of
        /// FLOAT_Value_to_PHYS test it for null before use.
        /// </summary>
        public T_COMPU_TAB O_TAB = null;
        /// <summary>
        /// Set by InitComponents for T_TAB_VERB methods; while it is null the verbal-table branches
        /// keep their starting result, "CONV_ERR" forward and -1 backward.
        /// </summary>
        public T_COMPU_VTAB O_VTAB = null;

        public T_COMPU_METHOD(KeyWords.Value v, List<string> items)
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
        /// <summary>
        /// Parsed from the parameter text by E_ConversionType.ToValue on every read rather than
        /// cached; the default branches read it again only to name it in the exception message.
        /// </summary>
        public E_ConversionType.Values P_ConversionType
        {
            get
            {
                return E_ConversionType.ToValue(Params[(int)Fields.F_ConversionType]);
            }
        }
        public string P_Format
        {
            get
            {
                return Params[(int)Fields.F_Format];
            }
        }
        /// <summary>
        /// Passes the stored unit through Common.FixDegreeChar on every read; Get_Unit and
        /// INT_Value_to_PHYS_With_Unit both take their text from here.
        /// </summary>
        public string P_Unit
        {
            get
            {
                return Common.FixDegreeChar(Params[(int)Fields.F_Unit]);
            }
        }

        //----------------------------------------------
        //
        //  INTERFACE FUNCTIONS
        //
        //----------------------------------------------
        public T_COEFFS GetParam_COEFFS()
        {
            // Supplies the six coefficients for T_RAT_FUNC; both conversion directions read them
            // without a null check, so a rational-function method needs this sub-section.
            return GetParam<T_COEFFS>();
        }

        public T_COEFFS_LINEAR GetParam_COEFFS_LINEAR()
        {
            // Supplies a and b for T_LINEAR; as with the rational coefficients, the result is used
            // without a null check.
            return GetParam<T_COEFFS_LINEAR>();
        }

        public T_COMPU_TAB_REF GetParam_COMPU_TAB_REF()
        {
            // Read only by InitComponents, which takes the table name from it.
            return GetParam<T_COMPU_TAB_REF>();
        }

        /// <summary>
        /// Must run after the module's DictCompuVTab and DictCompuTab hold their tables and before
        /// any verbal-table conversion, because it looks up the table named by the COMPU_TAB_REF
        /// sub-section once and keeps the object. For T_TAB_VERB the name is looked up in
        /// DictCompuVTab, for T_TAB_NOINTP in DictCompuTab; every other conversion type leaves
        /// O_TAB and O_VTAB as they are.
        /// </summary>
        public void InitComponents(T_MODULE m)
        {
            switch (P_ConversionType)
            {
                case E_ConversionType.Values.T_TAB_VERB:
                    T_COMPU_TAB_REF param = GetParam_COMPU_TAB_REF();
                    O_VTAB = m.DictCompuVTab[param.P_ConversionTable];
                    break;
                case E_ConversionType.Values.T_TAB_NOINTP:
                    T_COMPU_TAB_REF param2 = GetParam_COMPU_TAB_REF();
                    O_TAB = m.DictCompuTab[param2.P_ConversionTable];
                    break;

            }
        }


        //----------------------------------------------
        //
        //  PRIVATE FNCS
        //
        //----------------------------------------------
        private bool BIsFloatInLimits(float[] limits, float f_value, float cur_max, ref float out_value)
        {    // Find smaller extremum as possible.
            foreach (var lim in limits)
            {
                if (lim != 0)
                {
                    if (Common.FloatZero(f_value))
                    {    // Generate min limit here. 
                        out_value = lim;
                        return true;
                    }
                    else if (Common.FloatZero(cur_max))
                    {    // Generate max limit here.
                        out_value = lim;
                        return true;
                    }

                    if (lim > f_value && lim < cur_max)
                    {
                        out_value = lim;
                        return true;
                    }
                }
            }

            out_value = float.MaxValue;

            return false;
        }

        /// <summary>
        /// An empty custom_format falls back to the method's own P_Format and any other string
        /// overrides it; Common.FormatNumber then renders the double with the chosen format.
        /// </summary>
        private string ApplyFormat(double f, string custom_format)
        {
            string format = (custom_format != "") ? custom_format : P_Format;

            return Common.FormatNumber(f, format);
        }

        //----------------------------------------------
        //
        //  PUBLIC FUNCTIONS
        //
        //----------------------------------------------
        public string FLOAT_Value_to_PHYS(double v_float, string custom_format = "")
        {    // Convert the given FLOAT value into its physical value.

            // Starting result, returned as is when a T_TAB_VERB method has no resolved O_VTAB.
            string result = "CONV_ERR";

            switch (P_ConversionType)
            {
                case E_ConversionType.Values.T_IDENTICAL:
                    result = ApplyFormat(v_float, custom_format);
                    break;
                case E_ConversionType.Values.T_LINEAR:
                    T_COEFFS_LINEAR param_LINEAR = GetParam_COEFFS_LINEAR();
                    {
                        // Linear form phys = a × raw + b, computed in double from the float
                        // coefficients. Example: a = 0.5, b = 10 and raw 40 give 30 before
                        // formatting.
                        double f_result = param_LINEAR.P_a * v_float + param_LINEAR.P_b;
                        result = ApplyFormat(f_result, custom_format);
                    }
                    break;
                case E_ConversionType.Values.T_RAT_FUNC:
                    T_COEFFS param_COEF = GetParam_COEFFS();
                    // The rational form accepts two shapes, chosen by whether e is zero; any other
                    // mix of coefficients throws instead of computing.
                    if (!Common.FloatZero(param_COEF.P_e))
                    {
                        // With e non-zero only c, e and f may be set; a non-zero a, b or d throws.
                        if ((!Common.FloatZero(param_COEF.P_a) ||
                            (!Common.FloatZero(param_COEF.P_b))) ||
                            (!Common.FloatZero(param_COEF.P_d)))
                        {
                            throw new Exception(String.Format("Device Malfunction: Multiple Zero Coefficient"));
                        }

                        // Example: c = 100, f = 2, e = 4 and raw 10 give (10 - 2) / 4 = 2. A raw 0
                        // divides c by 0.0 in double arithmetic, which gives infinity or NaN
                        // rather than an exception.
                        double f_result =
                                  (param_COEF.P_c / v_float - param_COEF.P_f) / param_COEF.P_e;

                        result = ApplyFormat(f_result, custom_format);
                    }
                    else
                    {
                        // With e zero, a and d must also be zero, leaving b, c and f.
                        if ((!Common.FloatZero(param_COEF.P_a)) ||
                            (!Common.FloatZero(param_COEF.P_d)) ||
                            (!Common.FloatZero(param_COEF.P_e)))
                        {
                            throw new Exception(String.Format("Device Malfunction: Multiple Zero Coefficient"));
                        }

                        // b is the divisor of the next formula, so a zero b throws.
                        if (Common.FloatZero(param_COEF.P_b))
                            throw new Exception(String.Format("Device Malfunction: Zero Coefficient"));

                        // Example: f = 2, c = 2, b = 4 and raw 7 give (14 - 2) / 4 = 3.
                        double f_result = (v_float * param_COEF.P_f - param_COEF.P_c) / param_COEF.P_b;

                        result = ApplyFormat(f_result, custom_format);
                    }
                    break;
                case E_ConversionType.Values.T_TAB_VERB:
                    if (O_VTAB != null)
                    {
                        // The raw value is narrowed to float and matched by Common.FloatEqual; an
                        // unmatched value yields an empty string rather than "CONV_ERR".
                        result = O_VTAB.O_VALUE_PAIRS.In_to_Out_Value((float)v_float);
                    }
                    break;
                case E_ConversionType.Values.T_TAB_INTP:
                    if (O_TAB != null)
                    {

                    }
                    break;
                case E_ConversionType.Values.T_TAB_NOINTP:
                    if (O_TAB != null)
                    {

                    }
                    break;
                default:
                    // Unknown conversion types throw, with the type named in the message.
                    throw new Exception(String.Format("Unknown ConversionType: {0}", P_ConversionType));
            }

            return result;
        }

        /// <summary>
        /// The Int64 is widened to double, so magnitudes above 2^53 lose their lowest digits before
        /// conversion.
        /// </summary>
        public string INT_Value_to_PHYS(Int64 v_int, string custom_format = "")
        {
            return FLOAT_Value_to_PHYS(v_int, custom_format);
        }

        public string INT_Value_to_PHYS_With_Unit(Int64 v_int, string custom_format = "")
        {
            // Joins the converted text and P_Unit with one space, e.g. "30" and "km/h" give "30
            // km/h".
            return INT_Value_to_PHYS(v_int, custom_format) + " " + P_Unit;
        }

        /// <summary>
        /// Maps a physical string back to a raw value and rounds it with Math.Round, which by
        /// default rounds halves to even, so 2.5 gives 2 and 3.5 gives 4. Unlike
        /// PHYS_to_FLOAT_Value, conversion types without a branch here return 0 instead of
        /// throwing.
        /// </summary>
        public Int64 PHYS_to_INT_Value(string v_phys)
        {   // NOTE: Clipping not implemented yet. To do so, read value again from device using certain
            //       funcs in ASAP2xCP container. Since this section does not have any reference to any
            //       other section, we'll not be able to read them.
            double result = -1;

            switch (P_ConversionType)
            {
                case E_ConversionType.Values.T_IDENTICAL:
                    {
                        result = Common.StringToSingle(v_phys);

                    }
                    break;
                case E_ConversionType.Values.T_LINEAR:
                    T_COEFFS_LINEAR param_LINEAR = GetParam_COEFFS_LINEAR();
                    {
                        // a is the divisor when solving the linear form for the raw value, so a
                        // zero a throws.
                        if (Common.FloatZero(param_LINEAR.P_a))
                            throw new Exception(String.Format("Device Malfunction: Zero Divider"));

                        // Inverse of the forward linear form, raw = (phys - b) / a. Example: phys
                        // 30, a = 0.5 and b = 10 give 40, the raw value the forward trace started
                        // from.
                        result = (Common.StringToSingle(v_phys) - param_LINEAR.P_b) / param_LINEAR.P_a;
                    }
                    break;
                case E_ConversionType.Values.T_RAT_FUNC:
                    {
                        result = Common.StringToSingle(v_phys);

                        T_COEFFS param_COEF = GetParam_COEFFS();
                        {
                            // The physical value x goes into (a·x² + b·x + c) / (d·x² + e·x + f).
                            // Example: b = 4, c = 2, f = 2, the rest zero, and x = 3 give 14 / 2 =
                            // 7, which the forward branch for e = 0 turns back into 3.
                            double numer = param_COEF.P_a * result * result +
                                param_COEF.P_b * result + param_COEF.P_c;

                            double denom = param_COEF.P_d * result * result +
                                param_COEF.P_e * result + param_COEF.P_f;

                            // The denominator is narrowed to float for the zero test only; the
                            // division below still uses the double.
                            if (Common.FloatZero((float)denom))
                                throw new Exception(String.Format("Device Malfunction: Zero Divider"));

                            result = numer / denom;
                        }
                    }
                    break;
                case E_ConversionType.Values.T_TAB_VERB:
                    if (O_VTAB != null)
                    {
                        // An unmatched string comes back from Out_to_In_Value as float.MinValue
                        // and goes on to the rounding like any other number.
                        result = O_VTAB.O_VALUE_PAIRS.Out_to_In_Value(v_phys);
                    }
                    break;
                default:
                    // Returns straight away, skipping the final rounding.
                    return 0;
            }

            return (Int64)Math.Round(result);
        }

        /// <summary>
        /// Follows the same branches as PHYS_to_INT_Value without rounding; unlike it, an unhandled
        /// conversion type throws, and an unresolved O_VTAB returns the starting -1.
        /// </summary>
        public double PHYS_to_FLOAT_Value(string v_phys)
        {   // NOTE: Clipping not implemented yet. To do so, read value again from device using certain
            //       funcs in ASAP2xCP container. Since this section does not have any reference to any
            //       other section, we'll not be able to read them.
            double result = -1;

            switch (P_ConversionType)
            {
                case E_ConversionType.Values.T_IDENTICAL:
                    {
                        result = Common.StringToSingle(v_phys);

                    }
                    break;
                case E_ConversionType.Values.T_LINEAR:
                    T_COEFFS_LINEAR param_LINEAR = GetParam_COEFFS_LINEAR();
                    {
                        if (Common.FloatZero(param_LINEAR.P_a))
                            throw new Exception(String.Format("Device Malfunction: Zero Divider"));

                        result = (Common.StringToSingle(v_phys) - param_LINEAR.P_b) / param_LINEAR.P_a;
                    }
                    break;
                case E_ConversionType.Values.T_RAT_FUNC:
                    {
                        result = Common.StringToSingle(v_phys);

                        T_COEFFS param_COEF = GetParam_COEFFS();
                        {
                            // Numerator and denominator are narrowed to float here, so the
                            // quotient carries only float precision, unlike the double arithmetic
                            // of PHYS_to_INT_Value.
                            float numer = (float)(param_COEF.P_a * result * result +
                                param_COEF.P_b * result + param_COEF.P_c);

                            float denom = (float)(param_COEF.P_d * result * result +
                                param_COEF.P_e * result + param_COEF.P_f);

                            if (Common.FloatZero(denom))
                                throw new Exception(String.Format("Device Malfunction: Zero Divider"));

                            result = numer / denom;
                        }
                    }
                    break;
                case E_ConversionType.Values.T_TAB_VERB:
                    if (O_VTAB != null)
                    {
                        // No match returns float.MinValue as the result.
                        result = O_VTAB.O_VALUE_PAIRS.Out_to_In_Value(v_phys);
                    }
                    break;
                default:
                    throw new Exception(String.Format("Unknown ConversionType: {0}", P_ConversionType));
            }

            return result;
        }

        /// <summary>
        /// Returns the same text as P_Unit, FixDegreeChar applied.
        /// </summary>
        public string Get_Unit()
        {
            return P_Unit;
        }
    }
}
