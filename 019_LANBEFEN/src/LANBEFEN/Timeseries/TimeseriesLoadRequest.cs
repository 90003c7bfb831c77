/*
 * Pairs a series collection with the options to load it with.
 */
namespace LANBEFEN.Timeseries
{
    using System;

    [Serializable]
    public class TimeseriesLoadRequest
    {
        public TimeseriesCollection Series;
        public TimeseriesOptions Options;
    }
}
