using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Threading;
using Browser.Infrastructure;
using GARRALIN.DataInsight.Database.Allatia.Configuration;
using GARRALIN.DataInsight.Database.Allatia.Contracts;
using Magellan.EViews;
using Models;
using Models.Classification;
using Models.ResultsFilter;
using Models.Timeseries;
using search_results;

// The service locator is one for the process, as in the program: tests that set it run one at a time.
[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

namespace Browser.Tests
{
    // The parts around the screens' view models that talk to EViews, the Magellan server or WPF.

    class ResultsViewFake : IResultsView
    {
        public IViewModel ViewModel { get; set; }
        /// <summary>
        /// The very list passed to SetColumnsOrder, null until the view model calls it.
        /// </summary>
        public IList<TimeSeriesAttribute> ColumnsOrder;
        public int SortingCleared;
        /// <summary>
        /// Counts calls, so a test compares against a value read before acting to see that a reset
        /// happened.
        /// </summary>
        public void ClearSorting() { SortingCleared++; }
        public void ActivateListView() { }
        public void ToggleVisibilityOfDetailsPane() { }
        public void SetColumnsOrder(IList<TimeSeriesAttribute> columnsOrder) { ColumnsOrder = columnsOrder; }
        public void StoreColumnsOrder() { }
    }

    class ExporterFake : ITimeSeriesToEViewsExporter
    {
        public List<ITimeseriesModel> Exported;
        /// <summary>
        /// Copies the sequence into a new list; null means Export was never called, and each call
        /// replaces the previous list.
        /// </summary>
        public void Export(IEnumerable<ITimeseriesModel> timeseries) { Exported = new List<ITimeseriesModel>(timeseries); }
    }

    class EViewsContextFake : IAllatiaContextAccessor
    {
        public MnemonicPreference Preference;
        /// <summary>
        /// Signalled by SetMnemonicPreference and left set, so a test can wait with a timeout for
        /// the write.
        /// </summary>
        public readonly ManualResetEventSlim Set = new ManualResetEventSlim();
        public MnemonicPreference GetMnemonicPreference() { return Preference; }
        public void SetMnemonicPreference(MnemonicPreference mnemonicPreference) { Preference = mnemonicPreference; Set.Set(); }
    }

    class ConfigFake : IConfigProvider
    {
        /// <summary>
        /// Only ProfileConfig carries data; the other sections are always null, and Load and
        /// SaveProfile do nothing.
        /// </summary>
        public CommonConfigSection CommonConfig { get { return null; } }
        public EnvironmentConfigSection EnvironmentConfig { get { return null; } }
        public ProfileConfigSection ProfileConfig { get; set; }
        public void Load() { }
        public void SaveProfile() { }
    }

    class MagellanSearchFake : IMagellanSearchService
    {
        public ulong CountAnswer;
        public string CountedKeyword;
        public SelectionsModel CountedSelections;
        public SortedSet<ulong> Found = new SortedSet<ulong>();
        public ArrayList SearchedIds;

        public IResultsModel Search(string keyword, SelectionsModel selections) { return null; }

        public ulong Count(string keyword, SelectionsModel selections)
        {
            CountedKeyword = keyword;
            CountedSelections = selections;
            return CountAnswer;
        }

        /// <summary>
        /// Records the ids and returns the Found set itself, so a test replaces Found before each
        /// search.
        /// </summary>
        public SortedSet<ulong> SearchInResults(ArrayList ids, string keywords)
        {
            SearchedIds = ids;
            return Found;
        }
    }

    static class Rows
    {
        /// <summary>
        /// Names come from the id: id 7 gives "G7" as series and Galtavex name and "B7" as Belrobex
        /// name.
        /// </summary>
        public static TimeseriesModel Series(ulong id, int seasonalAdjustment, int realNominal)
        {
            return new TimeseriesModel
            {
                SeriesId = id,
                SeriesName = "G" + id,
                GaltavexSeriesName = "G" + id,
                BelrobexSeriesName = "B" + id,
                SeasonalAdjustmentCode = seasonalAdjustment,
                RealNominalCode = realNominal
            };
        }

        public static ResultsModel Results(params ITimeseriesModel[] series)
        {
            return new ResultsModel(new ResultsFilter()) { Series = new ObservableCollection<ITimeseriesModel>(series) };
        }
    }
}
