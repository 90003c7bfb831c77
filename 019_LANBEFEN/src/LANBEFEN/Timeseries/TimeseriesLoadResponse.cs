/*
 * Carries two timeseries collections from a load, Series and SeriesForFormulas, and reports the
 * size of each, counting a null collection as zero.
 */
using System;

namespace LANBEFEN.Timeseries
{
    [Serializable]
    public class TimeseriesLoadResponse
    {
        public TimeseriesCollection Series;
        public TimeseriesCollection SeriesForFormulas;

        public TimeseriesLoadResponse()
        {

        }

        public int nSeries()
        {
            int n = 0;
            if (Series != null)
            {
                n = Series.count();
            }
            return n;
        }

        public int nSeriesForFormulas()
        {
            int n = 0;
            if (SeriesForFormulas != null)
            {
                n = SeriesForFormulas.count();
            }
            return n;
        }
    }
}
