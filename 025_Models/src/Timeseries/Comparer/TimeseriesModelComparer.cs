/*
 * Orders TimeseriesModel rows by the column named in SortBy, negating each result for a descending
 * sort. Strings go through string.Compare, and other values go through their own CompareTo.
 */
using System;
using System.ComponentModel;


namespace Models.Timeseries.Comparer
{
    public class TimeseriesModelComparer : ListViewCustomComparer<TimeseriesModel>
    {
        public override int Compare(TimeseriesModel x, TimeseriesModel y)
        {
            // SortBy must match a case label exactly, since switch matching is case-sensitive; any
            // other name returns 0, so every pair ties.
            switch (SortBy)
            {
                case "Frequency":
                    // Sorts by the numeric frequency code, not by a display name.
                    return CompareValues(x.FrequencyCode, y.FrequencyCode);
                case "SeriesName":
                    return CompareStrings(x.SeriesName, y.SeriesName);
                case "SeriesType":
                    return CompareStrings(x.SeriesType, y.SeriesType);
                case "StartDate":
                    // Dates compare the wrapped DateTime values, so the order is chronological
                    // rather than by the displayed text.
                    return CompareValues(x.StartDate.Value, y.StartDate.Value);
                case "EndDate":
                    return CompareValues(x.EndDate.Value, y.EndDate.Value);
                case "BankNames":
                    // BankNames goes through CompareValues, so its type must convert to
                    // IComparable.
                    return CompareValues(x.BankNames, y.BankNames);
                case "Concept":
                    return CompareStrings(x.Concept, y.Concept);
                case "Conversion":
                    return CompareStrings(x.Conversion, y.Conversion);
                case "GeoLocation":
                    return CompareStrings(x.GeoLocation, y.GeoLocation);
                case "Industry":
                    return CompareStrings(x.Industry, y.Industry);
                case "LastUpdate":
                    return CompareValues(x.LastUpdate.Value, y.LastUpdate.Value);
                case "ShortLabel":
                    return CompareStrings(x.ShortLabel, y.ShortLabel);
                case "RealNominal":
                    return CompareStrings(x.RealNominal, y.RealNominal);
                case "SeasonalAdjustment":
                    return CompareStrings(x.SeasonalAdjustment, y.SeasonalAdjustment);
                case "Unit":
                    return CompareStrings(x.Unit, y.Unit);
                case "Scale":
                    return CompareStrings(x.Scale, y.Scale);
                case "Source":
                    return CompareStrings(x.Source, y.Source);
                default:
                    return 0;
            }
        }

        private int CompareStrings(string valueX, string valueY)
        {
            // string.Compare is culture-sensitive and puts null first; negating reverses this, so
            // in a descending sort nulls come last.
            return SortDirection.Equals(ListSortDirection.Ascending) ? string.Compare(valueX, valueY) : -1 * string.Compare(valueX, valueY);
        }

        /// <summary>
        /// A null x sorts before any value, as string.Compare does. y is passed through to the value's
        /// own CompareTo.
        /// </summary>
        private int CompareValues(IComparable x, IComparable y)
        {
            int result = x == null ? (y == null ? 0 : -1) : x.CompareTo(y);
            // Example: a null x with a set y gives -1 ascending and 1 descending, moving null to
            // the end.
            return SortDirection.Equals(ListSortDirection.Ascending) ? result : -1 * result;
        }
    }
}
