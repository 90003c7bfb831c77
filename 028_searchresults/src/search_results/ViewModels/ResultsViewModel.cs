/*
 * Drives the search-results screen. It holds the current results model and keeps a backup of the
 * full series list, and both filtering and search-within-results rebuild the visible list from
 * that backup. User commands become event-aggregator messages, view calls or background work, and
 * most command actions dereference Results and the backup, so Results must be set before they run.
 * Column visibility and order are read from the profile configuration at construction and written
 * back by StoreVisibleColumns and StoreColumnsOrder. A counter fed by busy-indicator events keeps
 * the busy indicator visible until every pending operation has reported idle.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Reflection;
using GARRALIN.DataInsight.Database.Allatia.Configuration;
using GARRALIN.DataInsight.Database.Allatia.Contracts;
using Magellan.EViews;
using Magellan.Searching;
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using Models;
using Models.Profile;
using Models.ResultsColumns;
using Models.Timeseries;
using log4net;
using Browser.Infrastructure;

namespace search_results.ViewModels
{
    public class ResultsViewModel : ViewModelBase, IResultsViewModel, IHelpIdProvider
    {
        /// <summary>
        /// Full series list captured when Results is set; filtering, search-within-results and
        /// mnemonic changes work on this list rather than on Results.Series, which
        /// ShowVisibleSeries replaces.
        /// </summary>
        private ObservableCollection<ITimeseriesModel> _backupSeries;
        private IResultsModel _results;
        private readonly IEventAggregator _eventAggregator;
        private readonly IUnityContainer _container;
        private readonly ITimeSeriesToEViewsExporter _exportToEviews;
        private readonly IResultsView _view;
        private readonly IUserProfileModel _profile;
        private readonly IAllatiaContextAccessor _contextAccessor;
        private readonly IConfigProvider _configProvider;
        private readonly IColumnsVisibility _columns;

        #region fields

        private bool _busyIndicatorVisible;
        /// <summary>
        /// Number of busy notifications minus idle notifications received so far; the indicator
        /// shows while this is above zero.
        /// </summary>
        private int _busyIndicatorCount;
        private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
        /// <summary>
        /// Mirror the profile's mnemonic preference; the constructor sets at most one of them from
        /// the stored preference, but the setters change each flag on its own.
        /// </summary>
        private bool _belrobex;
        private bool _galtavex;

        #endregion

        #region commands

        public DelegateCommand BackToSearchCommand { get; set; }
        public DelegateCommand ExportToEViewsCommand { get; set; }
        public DelegateCommand SearchInResultsCommand { get; set; }
        public DelegateCommand ClearSearchCommand { get; set; }
        public DelegateCommand ExpandFiltersCommand { get; set; }
        public DelegateCommand ResetFiltersCommand { get; set; }
        public DelegateCommand SelectAllCommand { get; set; }
        public DelegateCommand HelpCommand { get; set; }
        #endregion
        /// <summary>
        /// Starts true, so the details pane counts as shown until the first change.
        /// </summary>
        private bool _isExpanded = true;

        public ResultsViewModel(IResultsView view,  IEventAggregator eventAggregator,
                                IUnityContainer container, ITimeSeriesToEViewsExporter exportToEviews, IColumnsVisibility columns,
                                IUserProfileModel profile, IAllatiaContextAccessor contextAccessor, 
                                IConfigProvider configProvider) : base(view)
        {
            _view = view;
            _eventAggregator = eventAggregator;
            _container = container;
            _exportToEviews = exportToEviews;
            _columns = columns;
            _profile = profile;
            _contextAccessor = contextAccessor;
            _configProvider = configProvider;

            BackToSearchCommand = new DelegateCommand(BackToSearchAction);
            ExportToEViewsCommand = new DelegateCommand(ExportToEViewsAction, CanExport);
            SearchInResultsCommand = new DelegateCommand(SearchInResultsAction,CanSearch);
            ClearSearchCommand = new DelegateCommand(ClearSearchAction);
            ExpandFiltersCommand = new DelegateCommand(ExpandFiltersAction);
            ResetFiltersCommand = new DelegateCommand(ResetFiltersAction);
            SelectAllCommand = new DelegateCommand(SelectAllAction);
            HelpCommand = new DelegateCommand(HelpAction);

            // Runs before any Results is assigned, so the grid columns follow the saved profile as
            // soon as the view model exists.
            SetColumnsOrderAndVisibility();

            _eventAggregator.
                GetEvent<BusyIndicatorForResultsEvent>().Subscribe(ShowHideBusyIndicator);

            // Loads the stored preference into the profile and raises a change notification for
            // whichever flag it matches, so bound toggles show it from the start.
            _profile.MnemonicPreference = _contextAccessor.GetMnemonicPreference();
            _galtavex = _profile.MnemonicPreference.Equals(MnemonicPreference.GALTAVEX);
            _belrobex = _profile.MnemonicPreference.Equals(MnemonicPreference.BELROBEX);

            if (_galtavex) { OnPropertyChanged("Galtavex"); }
            if (_belrobex) { OnPropertyChanged("Belrobex"); }
        }

        /// <summary>
        /// Pushes the saved column order to the view, then sets each visibility flag. A null
        /// VisibleColumns list means no saved selection and shows every column; otherwise a column
        /// is shown only if its attribute is listed. Example: a list holding only Unit and Source
        /// leaves UnitCol and SourceCol true and the other seventeen flags false.
        /// </summary>
        private void SetColumnsOrderAndVisibility()
        {
            _view.SetColumnsOrder(_configProvider.ProfileConfig.ColumnsOrder);

            var vc = _configProvider.ProfileConfig.VisibleColumns;
            var nullList = vc == null;
            _columns.SeriesTypeCol = nullList || vc.Contains(TimeSeriesAttribute.SeriesType);
            _columns.BankNamesCol = nullList || vc.Contains(TimeSeriesAttribute.Banks);
            _columns.ConceptCol = nullList || vc.Contains(TimeSeriesAttribute.Concept);
            _columns.ConversionCol = nullList || vc.Contains(TimeSeriesAttribute.Conversion);
            _columns.DistributionCol = nullList || vc.Contains(TimeSeriesAttribute.Distribution);
            _columns.EndDateCol = nullList || vc.Contains(TimeSeriesAttribute.EndDate);
            _columns.ExplorerLabelCol = nullList || vc.Contains(TimeSeriesAttribute.ExplorerLabel);
            _columns.FrequencyCol = nullList || vc.Contains(TimeSeriesAttribute.Frequency);
            _columns.GeoLocationCol = nullList || vc.Contains(TimeSeriesAttribute.GeoLocation);
            _columns.IndustryCol = nullList || vc.Contains(TimeSeriesAttribute.Industry);
            _columns.KeyIndicatorCol = nullList || vc.Contains(TimeSeriesAttribute.KeyIndicator);
            _columns.LastUpdateCol = nullList || vc.Contains(TimeSeriesAttribute.LastUpdate);
            _columns.RealNominalCol = nullList || vc.Contains(TimeSeriesAttribute.RealNominal);
            _columns.ScaleCol = nullList || vc.Contains(TimeSeriesAttribute.Scale);
            _columns.SeasonalAdjustmentCol = nullList || vc.Contains(TimeSeriesAttribute.SeasonalAdjustment);
            _columns.ShortLabelCol = nullList || vc.Contains(TimeSeriesAttribute.ShortLabel);
            _columns.SourceCol = nullList || vc.Contains(TimeSeriesAttribute.Source);
            _columns.StartDateCol = nullList || vc.Contains(TimeSeriesAttribute.StartDate);
            _columns.UnitCol = nullList || vc.Contains(TimeSeriesAttribute.Unit);
        }

        private void HelpAction()
        {
            _eventAggregator.GetEvent<ShowHelpEvent>().Publish((HelpIds.BrowserResults));
        }

        public IColumnsVisibility Columns
        {
            get { return _columns; }
        }

        /// <summary>
        /// Marks every series currently in Results.Series as selected, then gives the list view
        /// focus; Results must already be set.
        /// </summary>
        private void SelectAllAction()
        {   
            Results.Series.ToList().ForEach(s=>s.IsSelected=true);
            _view.ActivateListView();
        }

        private void ResetFiltersAction()
        {
            Results.Filter.ResetFilters();
        }

        private void ExpandFiltersAction()
        {
            // Flips the model's filter-control visibility; the view is expected to bind to
            // IsControlVisible.
            Results.IsControlVisible = !Results.IsControlVisible;
        }

        /// <summary>
        /// The order of steps matters. Sorting is cleared and the backup taken from the new model's
        /// Series before the change handlers are attached and the first series is selected.
        /// Assigning null throws when the backup is taken, because Results.Series is dereferenced.
        /// </summary>
        public IResultsModel Results
        {
            get { return _results; }
            set 
            { 
                _results = value;
                _view.ClearSorting(); 
                SaveOriginalResults();
                Results.PropertyChanged += ResultsViewViewModelPropertyChanged;
                Results.Filter.PropertyChanged +=FilterPropertyChanged;
                SelectFirstSeries();
                OnPropertyChanged("Results");
            }
        }
        
        public bool IsExpanded
        {
            get { return _isExpanded; }
            set
            {
                // The view call toggles rather than sets the pane, so this guard keeps the pane in
                // step with the flag.
                if (value == _isExpanded) { return; }
                _isExpanded = value;
                _view.ToggleVisibilityOfDetailsPane();
                OnPropertyChanged("IsExpanded");
            }
        }

        private void SaveOriginalResults()
        {
            _backupSeries = Results.Series;
        }

        private void ExportToEViewsAction()
        {
            // With a null or empty checked set, the no-selection message is published and nothing
            // is exported.
            if (SeriesSetEmpty(_results.CheckedSeries))
                return;
            _exportToEviews.Export(_results.CheckedSeries);
        }

        private bool SeriesSetEmpty(IEnumerable<ITimeseriesModel> checkedseries)
        {
            // Returns true for null or empty input after publishing the no-series message, so
            // callers only need to return.
            if (checkedseries == null || !checkedseries.Any())
            {
                _eventAggregator.GetEvent<NoSeriesSelectedMessageEvent>().Publish(true);
                return true;
            }
            return false;
        }
       
        private void BackToSearchAction()
        {
            _eventAggregator.GetEvent<BackToSearchEvent>().Publish(true);
        }

        /// <summary>
        /// IsSelection changes re-evaluate whether export is allowed, and Keyword changes
        /// re-evaluate whether search is allowed. Every change re-raises Results, so bindings that
        /// go through it refresh.
        /// </summary>
        private void ResultsViewViewModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName.Equals("IsSelection"))
                ExportToEViewsCommand.RaiseCanExecuteChanged();
            if (e.PropertyName.Equals("Keyword"))
                SearchInResultsCommand.RaiseCanExecuteChanged();
            OnPropertyChanged("Results");
        }

        private void FilterPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Only the properties the model lists in FilterPopertyNames rebuild the visible list,
            // so other filter notifications leave the current selection alone.
            if (Results.FilterPopertyNames.Contains(e.PropertyName)) {ShowVisibleSeries();}
        }

        private bool CanExport()
        {
            return Results != null && Results.IsSelection;
        }
        
        /// <summary>
        /// Search is disabled without results, when the keyword is null or whitespace, or when it
        /// equals the keyword already searched. Example: after searching "gdp", typing "gdp" again
        /// keeps the command disabled until the text changes or the search is cleared.
        /// </summary>
        private bool CanSearch()
        {
            if (Results != null)
            {
                if (!string.IsNullOrEmpty(Results.SearchedKeyword) && Results.SearchedKeyword.Equals(Results.Keyword))
                    return false;
                if (Results.Keyword == null)
                    return false;
                if (string.IsNullOrEmpty(Results.Keyword.Trim()))
                    return false;
            }
            else
                return false;
            return true;
        }

        /// <summary>
        /// Searches within the full backup list, not the filtered one, on a background worker.
        /// DoWork catches any exception and returns it as the result, so the completion handler can
        /// rethrow it.
        /// </summary>
        private void SearchInResultsAction()
        {
            using (var bw = new BackgroundWorker())
            {
                var searchService = _container.Resolve<IMagellanSearchService>();
                ISearchInResultsParameters searchParams = new SearchInResultsParameters(_backupSeries, Results.Keyword);
                bw.DoWork += (s, e) => { try { e.Result = searchService.SearchInResults(searchParams.SeriesIDs, searchParams.Keyword); } catch (Exception ex) { e.Result = ex; } };
                bw.RunWorkerCompleted += (s, e) =>
                    {
                        // The idle notification is published before the exception check, so the
                        // busy count still drops when the rethrow follows.
                        _eventAggregator.GetEvent<BusyIndicatorForResultsEvent>().Publish(GetSearchWithinResultsActionArgs(false));
                        var exception = e.Result as Exception;
                        if (exception != null) throw exception;
                        // If the result is not a SortedSet<ulong>, the cast yields null and the
                        // no-results message is published.
                        Results.Filter.SeriesIds = e.Result as SortedSet<ulong>;
                        if (AnyResultsReturned(Results.Filter.SeriesIds))
                        {
                            // Recording SearchedKeyword and then raising CanExecuteChanged
                            // disables the search command until the keyword changes.
                            Results.SearchedKeyword = searchParams.Keyword;
                            Results.ClearSelection();
                            // Rebuilds the visible series from the backup, now limited by the
                            // filter's new search ids.
                            ShowVisibleSeries();
                            _view.ClearSorting();
                            SearchInResultsCommand.RaiseCanExecuteChanged();
                        }
                        else { NoResultsAction(); }
                    };
                bw.RunWorkerAsync();
                // When started from the UI thread, the completion handler is posted back to that
                // thread and runs after this method returns, so this busy notification is counted
                // before its matching idle one.
                _eventAggregator.GetEvent<BusyIndicatorForResultsEvent>().Publish(GetSearchWithinResultsActionArgs(true));
            }
        }

        private static BusyIndicatorEventArgs GetSearchWithinResultsActionArgs(bool iamBusy)
        {
            return GetArgs(iamBusy, "Showing search within results results");
        }

        private void ShowVisibleSeries()
        {
            // Replaces the visible list with the filter's sublist of the backup, then clears the
            // selection and selects the first entry.
            Results.Series = Results.Filter.CreateSublistOfvisibleTimeseries(_backupSeries);
            Results.ClearSelection();
            SelectFirstSeries();
        }

        private void SelectFirstSeries()
        {
            // A null or empty list leaves the selection unchanged; otherwise the first series
            // becomes both the current and the focused one, and the list view is activated.
            if (Results.Series != null && Results.Series.Count > 0)
            {
                Results.CurrentSelected = Results.Series[0];
                Results.CurrentFocused = Results.Series[0];
                _view.ActivateListView();
            }
        }

        private void NoResultsAction()
        {
            _eventAggregator.GetEvent<SearchWithoutResultsMessageEvent>().Publish(true);
        }

        private static bool AnyResultsReturned(SortedSet<ulong> set)
        {
            // A null or empty id set counts as no results.
            return set != null && set.Count > 0;
        }

        /// <summary>
        /// Empties both keyword fields and the filter's search state, then rebuilds the visible
        /// list from the backup, so only the remaining filters apply.
        /// </summary>
        private void ClearSearchAction()
        {
            Results.Keyword = string.Empty;
            Results.SearchedKeyword = string.Empty;
            Results.Filter.ResetSearchInResults();
            ShowVisibleSeries();
        }

        public void OnNavigatedTo(NavigationContext navigationContext)
        {
            Log.Debug("OnNavigatedTo ResultsViewModel - load data");
        }

        public bool IsNavigationTarget(NavigationContext navigationContext)
        {
            return true; // return false means forcibly create a new view, which causes serious memory leak.
        }
        public void OnNavigatedFrom(NavigationContext navigationContext) { }

        public bool BusyIndicatorVisible
        {
            get { return _busyIndicatorVisible; }
            // Raises a notification only when the value actually changes.
            set { if (value == _busyIndicatorVisible) { return; } _busyIndicatorVisible = value; OnPropertyChanged("BusyIndicatorVisible"); }
        }

        /// <summary>
        /// Each busy event adds one and each idle event subtracts one. For example, two overlapping
        /// searches give 1, 2, 1, 0, so the indicator hides only after the second one finishes. A
        /// count below zero is logged and leaves the indicator hidden. Null args throw.
        /// </summary>
        private void ShowHideBusyIndicator(BusyIndicatorEventArgs args)
        {
            if (args == null) throw new ArgumentNullException("args");
            // Serialises the read-modify-write of the counter among concurrent publishers.
            lock (this)
            {
                _busyIndicatorCount += args.IamBusy ? 1 : -1;
                if (_busyIndicatorCount < 0) Log.DebugFormat("{0}: busy indicator count below zero", args.Operation ?? "Unknown operation");
                BusyIndicatorVisible = _busyIndicatorCount > 0;
            }
        }
        
        private static BusyIndicatorEventArgs GetArgs(bool iamBusy, string operation) { return new BusyIndicatorEventArgs { IamBusy = iamBusy, Operation = operation }; }
        /// <summary>
        /// The same id that the help command publishes.
        /// </summary>
        public int HelpId { get { return HelpIds.BrowserResults; }  }

        public bool Belrobex
        {
            get { return _belrobex; }
            // Setting true switches the profile preference; setting false only clears this flag
            // and changes neither the preference nor the other flag.
            set
            {
                if (_belrobex == value) { return; }
                _belrobex = value;
                OnPropertyChanged("Belrobex");
                if (_belrobex) { ChangeMnemonicsPreferenceTo(MnemonicPreference.BELROBEX); }
            }
        }
	
        public bool Galtavex
        {
            get { return _galtavex; }
            set
            {
                if (_galtavex == value) { return; }
                _galtavex = value;
                OnPropertyChanged("Galtavex");
                if (_galtavex) { ChangeMnemonicsPreferenceTo(MnemonicPreference.GALTAVEX); }
            }
        }

        /// <summary>
        /// Rewrites the saved list in place from the current flags, the reverse of
        /// SetColumnsOrderAndVisibility. A null list is left null, so an unset selection still
        /// means all columns are shown.
        /// </summary>
        public void StoreVisibleColumns()
        {
            var vc = _configProvider.ProfileConfig.VisibleColumns;
            if (vc == null) { return; }
            vc.Clear();
            if (_columns.SeriesTypeCol) { vc.Add(TimeSeriesAttribute.SeriesType);}
            if (_columns.BankNamesCol) { vc.Add(TimeSeriesAttribute.Banks);}
            if (_columns.ConceptCol) { vc.Add(TimeSeriesAttribute.Concept);}
            if (_columns.ConversionCol) { vc.Add(TimeSeriesAttribute.Conversion);}
            if (_columns.DistributionCol) { vc.Add(TimeSeriesAttribute.Distribution);}
            if (_columns.EndDateCol) { vc.Add(TimeSeriesAttribute.EndDate);}
            if (_columns.ExplorerLabelCol) { vc.Add(TimeSeriesAttribute.ExplorerLabel);}
            if (_columns.FrequencyCol) { vc.Add(TimeSeriesAttribute.Frequency);}
            if (_columns.GeoLocationCol) { vc.Add(TimeSeriesAttribute.GeoLocation);}
            if (_columns.IndustryCol) { vc.Add(TimeSeriesAttribute.Industry);}
            if (_columns.KeyIndicatorCol) { vc.Add(TimeSeriesAttribute.KeyIndicator);}
            if (_columns.LastUpdateCol) { vc.Add(TimeSeriesAttribute.LastUpdate);}
            if (_columns.RealNominalCol) { vc.Add(TimeSeriesAttribute.RealNominal);}
            if (_columns.ScaleCol) { vc.Add(TimeSeriesAttribute.Scale);}
            if (_columns.SeasonalAdjustmentCol) { vc.Add(TimeSeriesAttribute.SeasonalAdjustment);}
            if (_columns.ShortLabelCol) { vc.Add(TimeSeriesAttribute.ShortLabel);}
            if (_columns.SourceCol) { vc.Add(TimeSeriesAttribute.Source);}
            if (_columns.StartDateCol) { vc.Add(TimeSeriesAttribute.StartDate);}
            if (_columns.UnitCol) { vc.Add(TimeSeriesAttribute.Unit);}
        }
        /// <summary>
        /// Replaces the saved order in place with the given sequence; ColumnsOrder itself must
        /// already exist and columnsOrder must not be null.
        /// </summary>
        public void StoreColumnsOrder(IList<TimeSeriesAttribute> columnsOrder)
        {
            _configProvider.ProfileConfig.ColumnsOrder.Clear();
            foreach(var colOrdinal in columnsOrder) { _configProvider.ProfileConfig.ColumnsOrder.Add(colOrdinal);}
        } 

        /// <summary>
        /// Updates the profile, renames each series in the backup list and clears sorting, so the
        /// backup must exist and Results must have been assigned first. The new preference is then
        /// saved on a background worker, and this method neither waits for that save nor checks its
        /// result.
        /// </summary>
        private void ChangeMnemonicsPreferenceTo(MnemonicPreference preference)
        {
            _profile.MnemonicPreference = preference;
            _backupSeries.ToList().ForEach(s => s.UpdateSeriesName(preference));
            _view.ClearSorting();
            using (var bw = new BackgroundWorker())
            {
                bw.DoWork += (s, e) => { _contextAccessor.SetMnemonicPreference(preference); };
                bw.RunWorkerAsync();
            }
        }
    }
}
