using System;
using System.Collections.Generic;

namespace ASAP2Lib
{
    /// <summary>
    /// Limits that axis values are clamped to: just inside the decimal range that the axis limits
    /// are cast to.
    /// </summary>
    public static class Calibration
    {
        public static double v_min_axis = -7.9E+28;
        public static double v_max_axis = 7.9E+28;
    }

    /// <summary>
    /// Limits that measurement and characteristic values are clamped to: just inside the decimal
    /// range that the limits are cast to.
    /// </summary>
    public static class ASAP2Data
    {
        public static double P_LowerLimit_MIN = -7.9E+28;
        public static double P_UpperLimit_MAX = 7.9E+28;
    }

    /// <summary>
    /// Text constants of the library.
    /// </summary>
    public static class Strings
    {
        /// <summary>
        /// Decimal separator of physical value texts; Common.StringToSingle reads them back with
        /// the invariant culture.
        /// </summary>
        public const string COMMA = ".";
    }

    public static class SortedDictionaryEx
    {
        /// <summary>
        /// Adds the entries of other; a key already present keeps its first value.
        /// </summary>
        public static void AddRange<K, V>(this SortedDictionary<K, V> d, SortedDictionary<K, V> other)
        {
            foreach (KeyValuePair<K, V> kv in other)
                if (!d.ContainsKey(kv.Key))
                    d.Add(kv.Key, kv.Value);
        }

        /// <summary>
        /// Adds the entry, or replaces the value of a key already present.
        /// </summary>
        public static void AddOverride<K, V>(this SortedDictionary<K, V> d, K key, V value)
        {
            d[key] = value;
        }

        public static void ForEach<T>(IEnumerable<T> items, Action<T> action)
        {
            foreach (T item in items)
                action(item);
        }
    }
}
