/*
 * Parses a verbal conversion table: after the fixed parameters, the constructor takes
 * P_NumberValuePairs pairs of raw number and display text from the start of _unprocessed_items
 * into O_VALUE_PAIRS and removes them from that list. T_COMPU_METHOD resolves an instance by name
 * in InitComponents, then calls In_to_Out_Value to show a raw value as text and Out_to_In_Value to
 * turn text back into the number. Both lookups scan in list order and return the first match, so
 * later duplicates are never reached. C_VALUE_PAIR also orders pairs by input, then text.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace ASAP2Lib.Sections
{
    public class T_COMPU_VTAB : SectionBase
    {
        public enum Fields : int
        {
            F_Name = 0,
            F_LongIdentifier = 1,
            F_ConversionType = 2,
            F_NumberValuePairs = 3,
        }

        public T_COMPU_VTAB(KeyWords.Value v, List<string> items)
            : base(v, items)
        {
            ProcessParams<Fields>();

            // ProcessItems reads the pair count from Params, so it is called after ProcessParams.
            ProcessItems();
        }

        /// <summary>
        /// C# runs field initialisers before the base and constructor bodies, so this list already
        /// exists when ProcessItems fills it.
        /// </summary>
        public C_VALUE_PAIRS O_VALUE_PAIRS = new C_VALUE_PAIRS();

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
                return Convert.ToUInt16(Params[(int)Fields.F_NumberValuePairs]);
            }
        }

        //----------------------------------------------
        //
        //  PRIVATE FNCS
        //
        //----------------------------------------------
        private void ProcessItems()
        {
            // Check if Number + value pairs are fed...
            for (int i = 0; i < P_NumberValuePairs * 2;)
            {
                // Needs at least twice the pair count of items; a count of 0 skips the loop and
                // removes nothing. Example: count 3 needs 6 items, read as (input, text) at
                // indices 0–1, 2–3 and 4–5, after which those 6 are removed.
                if (_unprocessed_items.Count < (P_NumberValuePairs * 2))
                {
                    throw new Exception(String.Format("[ERROR] T_COMPU_VTAB.ProcessItems()::Unexpected item count."));
                }

                C_VALUE_PAIR cVP = new C_VALUE_PAIR(_unprocessed_items[i], _unprocessed_items[i + 1]);
                O_VALUE_PAIRS.Add(cVP);
                i += 2;
            }

            // Now remove used items.
            _unprocessed_items.RemoveRange(0, P_NumberValuePairs * 2);
        }
        

        //----------------------------------------------
        //
        //  DEFINED CLASSES
        //
        //----------------------------------------------
        public class C_VALUE_PAIR : IComparable<C_VALUE_PAIR>
        {
            /// <summary>
            /// Compared with tolerance through Common.FloatEqual in In_to_Out_Value and CompareTo.
            /// </summary>
            public float InValue;
            /// <summary>
            /// Compared by exact, case-sensitive ordinal equality in Out_to_In_Value.
            /// </summary>
            public string OutValue;

            public C_VALUE_PAIR(string p_in, string p_out)
            {
                // Parsed with the invariant culture, so "1.5" means one and a half on any locale;
                // unparsable text throws FormatException while the table is being built.
                InValue = float.Parse(p_in, System.Globalization.NumberFormatInfo.InvariantInfo);
                OutValue = p_out;
            }
            public C_VALUE_PAIR(float p_in, string p_out)
            {
                InValue = p_in;
                OutValue = p_out;
            }

            /// <summary>
            /// Orders by InValue, and pairs whose inputs are FloatEqual by OutValue through
            /// string.CompareTo, which is culture-sensitive. It returns 0 only when the inputs are
            /// FloatEqual and the texts are identical. Example: (1, "B") sorts before (2, "A"), and
            /// (1, "A") before (1, "B").
            /// </summary>
            public int CompareTo(C_VALUE_PAIR other)
            {
                // It should be gracefully sorted if there is any in InValue.
                if ((Common.FloatEqual(InValue, other.InValue)))
                {
                    if (OutValue == other.OutValue)
                        return 0;
                }

                if (!Common.FloatEqual(InValue, other.InValue))
                {
                    // Inputs that differ beyond FloatEqual's tolerance are ordered by the plain
                    // float comparison.
                    return InValue.CompareTo(other.InValue);
                }

                return OutValue.CompareTo(other.OutValue);
            }
        }


        public class C_VALUE_PAIRS : List<C_VALUE_PAIR>
        {
            public Dictionary<float, string> ToDict()
            {
                Dictionary<float, string> result = new Dictionary<float, string>();

                for (int i = 0; i < this.Count; i++)
                {
                    // Dictionary.Add throws ArgumentException when two pairs have exactly the same
                    // InValue, although the tolerant lookups below would accept such a list.
                    result.Add(this[i].InValue, this[i].OutValue);
                }

                return result;
            }
            /// <summary>
            /// Returns the display texts in list order, duplicates kept.
            /// </summary>
            public List<string> ToStrings()
            {
                List<string> result = new List<string>();

                for (int i = 0; i < this.Count; i++)
                {
                    result.Add(this[i].OutValue);
                }

                return result;
            }

            /// <summary>
            /// Linear scan returning the text of the first pair whose input is FloatEqual to
            /// in_value; with no match it returns an empty string.
            /// </summary>
            public string In_to_Out_Value(float in_value)
            {
                for (int i = 0; i < Count; i++)
                {
                    if (Common.FloatEqual(this[i].InValue, in_value))
                    {
                        return this[i].OutValue;
                    }
                }

                return "";
            }

            /// <summary>
            /// First exact text match wins; with no match it returns float.MinValue, which the
            /// T_COMPU_METHOD callers pass on as a number.
            /// </summary>
            public float Out_to_In_Value(string out_value)
            {
                for (int i = 0; i < Count; i++)
                {
                    if (this[i].OutValue == out_value)
                    {
                        return this[i].InValue;
                    }
                }

                return float.MinValue;
            }
        }
    }
}
