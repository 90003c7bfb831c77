/*
 * Implements ITimeseriesAttributeDecoder with nothing but an empty parameterless constructor.
 */
using LANBEFEN.Timeseries;
using LANBEFEN.Persistence;

using Models;

namespace Magellan.Timeseries.AttributesDecode
{
    public class TimeseriesAttributeDecoder : ITimeseriesAttributeDecoder
    {
        public TimeseriesAttributeDecoder()
        {
        }

    }
}
