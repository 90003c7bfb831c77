/*
 * Declares what a caller can read from timeseries options: search fields, interval, the
 * separate-dates flag, and end dates looked up for each series by tsid.
 */
using LANBEFEN.Timeseries.Utility;
using LANBEFEN.Persistence.Search;

namespace LANBEFEN.Timeseries
{
    /// <summary>
    /// Interface for TimeseriesOptions
    /// </summary>
	public interface ITimeseriesOptionsForDbApp
	{
		SearchFields fields { get; set; }
		Utility.Interval interval { get; set; }
        bool SeparateDates { get; set; }
		bool containsEndDate(ulong tsid);
		TimeseriesDate getEndDate(ulong tsid);
	}
}
