/*
 * Declares a sorted set of series ids and resets for search-in-results and filters, and builds a
 * sublist of visible timeseries from a given collection, with change notification.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using Models.Timeseries;

namespace Models.ResultsFilter
{
    public interface IResultsFilter
    {
        SortedSet<ulong> SeriesIds { get; set; }
        void ResetSearchInResults();
        /// <summary>
        /// It returns a new collection built from the series passed in.
        /// </summary>
        ObservableCollection<ITimeseriesModel> CreateSublistOfvisibleTimeseries(ObservableCollection<ITimeseriesModel> series);
        void ResetFilters();
        event PropertyChangedEventHandler PropertyChanged;
    }
}
