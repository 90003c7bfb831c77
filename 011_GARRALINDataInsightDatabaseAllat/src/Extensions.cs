/*
 * Helpers that flatten key-value pairs into a two-column array and check strings for blankness.
 */
using System;
using System.Collections.Generic;

namespace GARRALIN.DataInsight.Database.Allatia.Contracts
{
    public static class Extensions
    {
        /// <summary>
        /// Row i holds the i-th pair in enumeration order, key in column 0 and value in column 1,
        /// so two pairs give a 2x2 array and none give 0x2.
        /// </summary>
        public static object[,] ToBiArray(this ICollection<KeyValuePair<String, object>> attributes)
        {
            var result = new Object[attributes.Count, 2];

            var count = 0;

            foreach (var indicator in attributes)
            {
                result[count, 0] = indicator.Key;
                result[count, 1] = indicator.Value;

                count++;
            }

            return result;
        }

        /// <summary>
        /// Returns true for null, empty and whitespace-only strings, even when called on null.
        /// </summary>
        public static bool IsBlank(this String s)
        {
            return String.IsNullOrWhiteSpace(s);
        }

        public static bool IsNotBlank(this String s)
        {
            return !s.IsBlank();
        }
    }
}
