/*
 * Sends a set of timeseries models to EViews and returns nothing.
 */
using System.Collections.Generic;
using Models.Timeseries;

namespace Magellan.EViews
{
    public interface ITimeSeriesToEViewsExporter
    {
        void Export(IEnumerable<ITimeseriesModel> timeseries);
    }
}
