/*
 * Maps a sequence of timeseries models to a list of EViews transfer objects.
 */
using System.Collections.Generic;
using Models.Timeseries;

namespace Magellan.EViews
{
    public interface ITimeSeriesToEViewsConverter
    {
        IList<GARRALIN.DataInsight.Database.Allatia.Contracts.EViewsTimeSeriesDTO> Convert(IEnumerable<ITimeseriesModel> timeseries);
    }
}
