/*
 * Builds a timeseries model from an untyped object or from a Timeseries.
 */
using Models.Timeseries;

namespace Magellan.Timeseries
{
    public interface ITimeseriesModelFactory
    {
        ITimeseriesModel BuildFromObj(object timeseries);
        ITimeseriesModel Build(LANBEFEN.Timeseries.Timeseries timeseries);
    }
}
