/*
 * Graph preview support for one series: an adjuster, data points passed one at a time to a
 * callback with an all-NA flag, and a preview refresh callback.
 */
using System;
using Models.Timeseries;

namespace Magellan.Graph
{
    public interface IGraphPreviewHelper
    {
        GraphPreviewAdjuster GetAdjuster(ITimeseriesModel series);
        void ConvertToDataPoints(ITimeseriesModel series, Action<DateTime, double> actionOnDataPoint, out bool areAllNA);
        void UpdateGraphPreview(ITimeseriesModel series, Action<ITimeseriesModel, IGraphPreviewSettings, IGraphPreviewHelper> showSeriesCallback);
    }
}
