/*
 * Drives the keyword search screen around one ISearchModel. SetDefaultValues creates the model,
 * hooks its property changes and loads five classification trees on a background worker; most
 * other members dereference Search without a null check, so it needs to run first. Filter changes
 * arrive as FilterSelectionUpdated events that refresh the selection summary shown in the view,
 * the geography and source counts, and an asynchronous results count, while count or keyword
 * changes rewrite the instruction texts and the search command's enabled state. Searches and
 * visibility recalculations run on BackgroundWorkers, and each reports start and stop through
 * BusyIndicatorEvent, which this class counts to show or hide the busy indicator.
 */
using System;
using System.ComponentModel;
using System.Linq;
using System.Reflection;
using System.Windows;
using Browser.Infrastructure;
using keyword_search_new.Selections;
using keyword_search_new.Views;
using log4net;
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.Events;
using Models;
using Models.Classification;
using Microsoft.Practices.Prism;

namespace keyword_search_new.ViewModels
{
    public class SearchViewModel : ViewModelBase, ISearchViewModel, IHelpIdProvider
    {
        /// <summary>
        /// Placeholder keyword text, passed to KeywordIsValid alongside the current keyword; the
        /// same text is restored by UserLeftKeyword when the box is left empty.
        /// </summary>
        private const string DefKeyword = "Type your keyword";
        private const string DefKeywordInstruction = "Type Search Criteria and/or Select Filters to Begin";
        private const string DefFilterInstruction = "";

        private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        #region construct
        /// <summary>
        /// Lock object guarding _backgroundRequest and the starting of _worker in UpdateVisibility
        /// and WorkCompleted.
        /// </summary>
        private readonly object _backgroundWork = new object();

        public SearchViewModel(ISearchView view, ISearchModelValidator searchModelValidator, IAsyncCount asyncCount,
            ISelectionConverter selectionConverter, ISearchService searchService, IEventAggregator eventAggregator,
            IClassificationLoaderService classificationLoaderService, ITreeHelper treeHelper):base(view)
        {
            _view = view;
            _searchModelValidator = searchModelValidator;
            _asyncCount = asyncCount;
            _selectionConverter = selectionConverter;
            _searchService = searchService;
            _eventAggregator = eventAggregator;
            _classificationLoaderService = classificationLoaderService;
            _treeHelper = treeHelper;

            SearchCommand = new DelegateCommand(SearchAction, CanSearch);
            ClearAllSelections = new DelegateCommand(ClearAllSelectionsAction);
            ClearGeoSelections = new DelegateCommand(ClearGeoSelectionsAction);
            ClearSourceSelections = new DelegateCommand(ClearSourceSelectionsAction);
            ClearConceptSelections = new DelegateCommand(ClearConceptSelectionsAction);
            ClearFrequencySelections = new DelegateCommand(ClearFrequencySelectionsAction);
            ClearSeriesTypeSelections = new DelegateCommand(ClearSeriesTypeSelectionsAction);
            HelpCommand = new DelegateCommand(HelpAction);
            ExpandFiltersCommand = new DelegateCommand(ExpandFiltersAction);
            ExpandFiltersCommand = new DelegateCommand(ExpandFiltersAction);

            // Single shared worker for visibility updates; DoWork and WorkCompleted fold newer
            // requests into the running work, so this worker handles one update at a time.
            _worker = new BackgroundWorker { WorkerReportsProgress = true };
            _worker.DoWork += DoWork;
            _worker.RunWorkerCompleted += WorkCompleted;

            _eventAggregator.GetEvent<BusyIndicatorEvent>().Subscribe(ShowHideBusyIndicator);

            // Three handlers share FilterSelectionUpdated: the summary text for the changed
            // classification, its checked-node count, and a fresh results count are each refreshed
            // when a filter changes.
            _eventAggregator.GetEvent<FilterSelectionUpdated>().Subscribe(UpdateFilterSelection);
            _eventAggregator.GetEvent<FilterSelectionUpdated>().Subscribe(UpdateSelectionsCount);
            _eventAggregator.GetEvent<FilterSelectionUpdated>().Subscribe(UpdateResultsCount);
        }

        private void UpdateResultsCount(ClassificationName classificationName)
        {
            // ulong.MaxValue is set before the asynchronous count starts; UpdateInstructions shows
            // an empty description for that value until Count changes again.
            Search.Count = ulong.MaxValue;
            _asyncCount.Count(_search);
        }

        private void UpdateSelectionsCount(ClassificationName classificationName)
        {
            // Only Geography and Source selection counts are tracked; other classification names
            // leave both counts unchanged.
            if (classificationName == ClassificationName.Geography) 
            {
             Search.GeographySelectionCount = _treeHelper.CountCheckedNodesRecursively(Search.Geography);
            }
            if (classificationName == ClassificationName.Source)
            {
                Search.SourceSelectionCount = _treeHelper.CountCheckedNodesRecursively(Search.Source);
            }
        }

        private void HelpAction()
        {
            _eventAggregator.GetEvent<ShowHelpEvent>().Publish(HelpIds.BrowserSearch);
        }

        private void UpdateFilterSelection(ClassificationName classificationName)
        {
            // Sort and SeriesGenre have no summary text and are ignored; any value not listed
            // throws.
            switch (classificationName)
            {
                case ClassificationName.Geography:
                    UpdateGeoSelections();
                    break;
                case ClassificationName.Source:
                    UpdateSourceSelections();
                    break;
                case ClassificationName.Concept:
                    UpdateConceptSelections();
                    break;
                case ClassificationName.Frequency:
                    UpdateFrequencySelections();
                    break;
                case ClassificationName.SeriesType:
                    UpdateSeriesTypeSelections();
                    break;
                case ClassificationName.Sort:
                case ClassificationName.SeriesGenre:
                    break;
                default:
                    throw new ArgumentOutOfRangeException("classificationName");
            }
                
        }

        private void ClearSeriesTypeSelectionsAction()
        {
            // Unlike the other clear actions, series type is reset through the Historical and
            // Forecast flags rather than a root node, then the model clears it and the summary is
            // redrawn.
            Search.Historical = false;
            Search.Forecast = false;
            Search.ClearSeriesTypeSelection();
            _view.SetRtfDocument(Search.Selections);
        }

        private void ClearFrequencySelectionsAction()
        {
            // Index 0 is the tree root, so the collection must already be loaded; the flag is set
            // before IsChecked is cleared so the uncheck happens with it in effect, then the model
            // clears its stored selection and the view is redrawn from Search.Selections.
            Search.Frequency[0].IsCheckedWithoutParentUpdating = true;
            Search.Frequency[0].IsChecked = false;
            Search.ClearFrequencySelection();
            _view.SetRtfDocument(Search.Selections);
        }

        private void ClearConceptSelectionsAction()
        {
            Search.Concept[0].IsCheckedWithoutParentUpdating = true;
            Search.Concept[0].IsChecked = false;
            Search.ClearConceptSelection();
            _view.SetRtfDocument(Search.Selections);
        }

        private void ClearSourceSelectionsAction()
        {
            Search.Source[0].IsCheckedWithoutParentUpdating = true;
            Search.Source[0].IsChecked = false;
            Search.ClearSourceSelection();
            _view.SetRtfDocument(Search.Selections);
        }

        private void ClearGeoSelectionsAction()
        {
            Search.Geography[0].IsCheckedWithoutParentUpdating = true;
            Search.Geography[0].IsChecked = false;
            Search.ClearGeoSelection();
            _view.SetRtfDocument(Search.Selections);
        }

        public void UpdateGeoSelections()
        {
            // Returns quietly while the Geography tree is not loaded; only the root's children are
            // summarised, and "locations" fills the "all ... from" phrase.
            if (Search.Geography==null||Search.Geography.Count <= 0)
                return;
            var children = Search.Geography[0].Children;
            Search.GeographySelections = _selectionConverter.GetSelectionText(children, "Geography", "locations");
            _view.SetRtfDocument(Search.Selections);
        }

        public void UpdateSourceSelections()
        {
            if (Search.Source == null || Search.Source.Count <= 0)
                return;
            var children = Search.Source[0].Children;
            Search.SourceSelections = _selectionConverter.GetSelectionText(children, "Source", "sources");
            _view.SetRtfDocument(Search.Selections);
        }

        public void UpdateConceptSelections()
        {
            if (Search.Concept == null || Search.Concept.Count <= 0)
                return;
            var children = Search.Concept[0].Children;
            Search.ConceptSelections = _selectionConverter.GetSelectionText(children, "Concept", "concepts");
            _view.SetRtfDocument(Search.Selections);
        }

        public void UpdateFrequencySelections()
        {
            if (Search.Frequency == null || Search.Frequency.Count <= 0)
                return;
            var children = Search.Frequency[0].Children;
            Search.FrequencySelections = _selectionConverter.GetSelectionText(children, "Frequency", "frequencies");
            _view.SetRtfDocument(Search.Selections);
        }

        public void UpdateSeriesTypeSelections()
        {
            // Passes SeriesTypeFilter as the item list itself rather than the children of a root
            // node.
            Search.SeriestypeSelections = _selectionConverter.GetSelectionText(Search.SeriesTypeFilter, "Series Type", "series types");
            _view.SetRtfDocument(Search.Selections);
        }

        private void ClearAllSelectionsAction()
        {
            // Resets the keyword to the placeholder; through SearchViewModelPropertyChanged this
            // also restarts the count if the model reports the Keyword change.
            Search.Keyword = "Type your keyword";
            Search.KeywordInstruction = DefKeywordInstruction;

            // Same root-uncheck sequence as the single clear actions, applied to all four trees;
            // every tree must already hold its root at index 0.
            Search.Geography[0].IsCheckedWithoutParentUpdating = true;
            Search.Geography[0].IsChecked = false;

            Search.Source[0].IsCheckedWithoutParentUpdating = true;
            Search.Source[0].IsChecked = false;

            Search.Concept[0].IsCheckedWithoutParentUpdating = true;
            Search.Concept[0].IsChecked = false;

            Search.Frequency[0].IsCheckedWithoutParentUpdating = true;
            Search.Frequency[0].IsChecked = false;

            Search.Historical = false;

            Search.Forecast = false;

            Search.ClearGeoSelection();
            Search.ClearConceptSelection();
            Search.ClearFrequencySelection();
            Search.ClearSourceSelection();
            Search.ClearSeriesTypeSelection();

            _view.SetRtfDocument(Search.Selections);
            // CanSearch depends on Search.Count, so the command's enabled state is re-queried
            // after the reset.
            SearchCommand.RaiseCanExecuteChanged();
        }

        private void ExpandFiltersAction()
        {
            FiltersVisible = !FiltersVisible;
        }

        #region SearchModel property change handle

        public ISearchModel Search
        {
            get { return _search; }
            set
            {
                // Reference comparison skips the notification when the same model instance is
                // assigned again.
                if (ReferenceEquals(value, _search))
                    return;

                _search = value;
                OnPropertyChanged("Search");
            }

        }

        #endregion

        #region fire searchAciton


        private void SearchAction()
        {

            // The search runs on a separate worker; its DoWork stores either the result or the
            // caught exception in e.Result, and the completion handler tells them apart.
            using (var w = new BackgroundWorker())
            {
                w.DoWork += (s, e) =>
                {
                    try
                    {
                        e.Result = _searchService.Search(_search);
                    }
                    catch (Exception x)
                    {
                        e.Result = x;
                    }
                };
                w.RunWorkerCompleted += (s, e) =>
                {
                    // The busy stop is published first, so the counter is decremented even when
                    // the result is null or an exception is rethrown below.
                    _eventAggregator.GetEvent<BusyIndicatorEvent>().Publish(GetSearchActionArgs(false));

                    if (e.Result == null)
                        return;

                    var error = e.Result as Exception;
                    // An exception captured on the worker is rethrown here, inside the completion
                    // handler.
                    if (error != null)
                        throw error;

                    var result = e.Result as IResultsModel;
                    // Any other non-null result type is ignored.
                    if (result != null)
                        _eventAggregator.GetEvent<ShowResultsEvent>().Publish(result);
                };

                w.RunWorkerAsync();
                // Busy start is published after RunWorkerAsync; the matching stop comes from the
                // completion handler.
                _eventAggregator.GetEvent<BusyIndicatorEvent>().Publish(GetSearchActionArgs(true));
            }
        }

        private static BusyIndicatorEventArgs GetSearchActionArgs(bool iamBusy)
        {
            return GetArgs(iamBusy, "Showing search results");
        }

        #endregion

        #region SeachCommand canexecut



        private bool CanSearch()
        {
            // The validator judges only Search.Count, so the command's state follows the count; it
            // is re-queried whenever Count changes and after clearing all selections.
            return (Search != null) && _searchModelValidator.IsValid(Search.Count);
        }

        private void UpdateInstructions(string keyword, string defKeyword, string defKeywordInstruction,
            int geographySelectionCount, int sourceSelectionCount, string defFilterInstruction, ulong count)
        {
            // The two branches differ only in whether the keyword is appended to the description
            // text.
            if (_searchModelValidator.KeywordIsValid(keyword, defKeyword))
            {
                // ulong.MaxValue shows no description, ulong.MaxValue - 1 shows a no-results
                // message, and any other value is a real count: with keyword "oil", 1500 gives
                // "More than 1000 results for oil" and restores the keyword instruction, while
                // 1000 gives "1000 results for oil" and clears both instructions.
                switch (count)
                {
                    case ulong.MaxValue - 1:
                        Search.ResultsCountDescription = "No results for " + keyword;
                        break;

                    case ulong.MaxValue:
                        Search.ResultsCountDescription = String.Empty;
                        break;
                    default:
                        {

                            if (count > 1000)
                            {

                                Search.KeywordInstruction = defKeywordInstruction;

                                // An empty filter instruction means the geography and source
                                // counts pass the validator; otherwise the validator's message is
                                // shown.
                                Search.FiltersInstruction =
                                    _searchModelValidator.FiltersSelectionIsValid(geographySelectionCount, sourceSelectionCount)
                                        ? string.Empty
                                        :
                                            _searchModelValidator.FiltersSelectionIsValidMessage(geographySelectionCount,
                                                sourceSelectionCount, defFilterInstruction);
                                Search.ResultsCountDescription = "More than 1000 results for " + keyword;

                            }

                            else
                            {
                                Search.KeywordInstruction = string.Empty;
                                Search.FiltersInstruction = string.Empty;
                                Search.ResultsCountDescription = count + " results for " + keyword;
                            }
                            break;
                        }
                 }
            }
            else
            {
                switch (count)
                {
                    case ulong.MaxValue - 1:
                        Search.ResultsCountDescription = "No results";
                        break;

                    case ulong.MaxValue:
                        Search.ResultsCountDescription = string.Empty;
                        break;
                    default:
                        {

                            if (count > 1000)
                            {

                                Search.KeywordInstruction = defKeywordInstruction;

                                Search.FiltersInstruction =
                                    _searchModelValidator.FiltersSelectionIsValid(geographySelectionCount, sourceSelectionCount)
                                        ? string.Empty
                                        :
                                            _searchModelValidator.FiltersSelectionIsValidMessage(geographySelectionCount,
                                                sourceSelectionCount, defFilterInstruction);
                                Search.ResultsCountDescription = "More than 1000 results";

                            }

                            else
                            {
                                Search.KeywordInstruction = string.Empty;
                                Search.FiltersInstruction = string.Empty;
                                Search.ResultsCountDescription = count + " results";
                            }
                            break;
                        }
                }
            }
        }

        #endregion

        #region run check visible nodes action

        public void UpdateVisibility(UpdateClassificationVisibilityRequest request)
        {
            // The newest request always replaces _backgroundRequest, even while the worker is
            // busy; the running DoWork loop or WorkCompleted picks it up later, so intermediate
            // requests may be skipped while the last one is still run.
            lock (_backgroundWork)
            {
                _backgroundRequest = request;
                // No second start is attempted while busy, since RunWorkerAsync throws on a busy
                // worker; busy start is published only when a run actually begins.
                if (_worker.IsBusy)
                    return;

                _worker.RunWorkerAsync(_backgroundRequest);
                _eventAggregator.GetEvent<BusyIndicatorEvent>().Publish(GetClassificationVisibilityRequestArgs(true));
            }
        }

        private void DoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                var request = (UpdateClassificationVisibilityRequest) e.Argument;
                var finished = false;
                // Loops until a pass ends with no newer request stored; after each pass e.Result
                // holds the request just processed, which WorkCompleted compares with
                // _backgroundRequest.
                while (!finished)
                {
                    UpdateVisibilityBlocking(request.Classification);
                    e.Result = request;
                    // _backgroundRequest is read here without the lock, so a request written at
                    // the same moment can be missed by this check; WorkCompleted then starts it.
                    if ((_backgroundRequest != null) && (_backgroundRequest != request))
                        request = _backgroundRequest;
                    else
                        finished = true;
                }
            }
            catch (Exception)
            {
                // On failure the result is null, so WorkCompleted runs no callback.
                e.Result = null;
            }
        }

        public void UpdateVisibilityBlocking(ClassificationName classificationName)
        {
            // Selections from every classification except the one being updated decide which of
            // its nodes stay visible; when called from DoWork this runs on the worker thread.
            var selectionsAfter = Search.CollectSelectionsExcept(classificationName);
            SelectionModel visibleNodes = _classificationLoaderService.CalculateVisibleNodes(selectionsAfter,
                classificationName);
            Search.ApplyVisibleNodes(visibleNodes);
        }

        private void WorkCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            try
            {
                // This null check runs outside the lock; the busy stop in the finally block is
                // still published.
                if (_backgroundRequest == null) return;
                lock (_backgroundWork)
                {
                    var request = e.Result as UpdateClassificationVisibilityRequest;
                    // A newer request that arrived after DoWork's last check restarts the worker;
                    // the start published here and the stop in finally keep the counter balanced:
                    // first start +1, restart +1 then -1, final completion -1, back to zero.
                    if ((request != null) && (_backgroundRequest != request))
                    {
                        _worker.RunWorkerAsync(_backgroundRequest);
                        _eventAggregator.GetEvent<BusyIndicatorEvent>().Publish(GetClassificationVisibilityRequestArgs(true));
                        return;
                    }
                    // The callback runs only for a successful run whose request is still the
                    // latest one.
                    if ((request == null) || (_backgroundRequest != request) || (request.Callback == null))
                        return;

                    request.Callback();
                }
            }
            finally
            {
                _eventAggregator.GetEvent<BusyIndicatorEvent>().Publish(GetClassificationVisibilityRequestArgs(false));
            }
        }

        private static BusyIndicatorEventArgs GetClassificationVisibilityRequestArgs(bool iamBusy)
        {
            return GetArgs(iamBusy, "Changing classification filters visibility");
        }
        #endregion

        #region KeywordTypingActions
        public void UserEnteredKeyword()
        {
            // Replaces the placeholder with an empty string; UserLeftKeyword restores it when the
            // keyword is still empty.
            if (Search.Keyword == "Type your keyword")
            {
                Search.Keyword = "";
            }
        }

        public void UserLeftKeyword()
        {
            if (Search.Keyword == "")
            {
                Search.Keyword = "Type your keyword";
            }
        }
        #endregion

        private void SearchViewModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Any of these four property changes rewrites the instruction and result-count texts.
            if (e.PropertyName == "Keyword" ||
                e.PropertyName == "GeographySelectionCount" ||
                e.PropertyName == "SourceSelectionCount" ||
                e.PropertyName == "Count")
            {
                UpdateInstructions(Search.Keyword, DefKeyword, DefKeywordInstruction,
                Search.GeographySelectionCount,
                Search.SourceSelectionCount, DefFilterInstruction, Search.Count);
            }
            if (e.PropertyName == "Count")
                SearchCommand.RaiseCanExecuteChanged();
            // A keyword change invalidates the current count: Count is reset to ulong.MaxValue,
            // which blanks the description through this same handler if the model raises Count,
            // and a new asynchronous count is requested.
            if (e.PropertyName == "Keyword")
            {
                Search.Count = ulong.MaxValue;
                _asyncCount.Count(_search);
            }

        }

        #endregion

        #region SetDefaults

        public void SetDefaultValues()
        {
            // Runs only once: a model already set means defaults were applied.
            if (Search != null)
                return;
            Search = new SearchModel {Keyword = DefKeyword, KeywordInstruction = DefKeywordInstruction};
            // This is the only place the property-change handler is attached, so instruction
            // updates depend on the model created here.
            Search.PropertyChanged += SearchViewModelPropertyChanged;

            using (var w = new BackgroundWorker())
            {
                // The five classification trees load on a worker; an exception is stored in
                // e.Result and rethrown by the completion handler, which publishes the busy stop
                // first.
                w.DoWork += (s, e) =>
                    {
                        try
                        {
                            Search.Geography = _classificationLoaderService.GetClassificationModel(ClassificationName.Geography);
                            Search.Source = _classificationLoaderService.GetClassificationModel(ClassificationName.Source);
                            Search.Concept = _classificationLoaderService.GetClassificationModel(ClassificationName.Concept);
                            Search.Frequency = _classificationLoaderService.GetClassificationModel(ClassificationName.Frequency);
                            Search.SeriesType = _classificationLoaderService.GetClassificationModel(ClassificationName.SeriesType);
                        }
                        catch (Exception x)
                        {
                            e.Result = x;
                        }

                    };
                w.RunWorkerCompleted += (s, e) =>
                    {
                        _eventAggregator.GetEvent<BusyIndicatorEvent>().Publish(GetSetDefaultsArgs(false));
                        var error = e.Result as Exception;
                        if (error != null)
                            throw error;
                    };
                w.RunWorkerAsync();
                _eventAggregator.GetEvent<BusyIndicatorEvent>().Publish(GetSetDefaultsArgs(true));
            }
        }


        private static BusyIndicatorEventArgs GetSetDefaultsArgs(bool iamBusy)
        {
            return GetArgs(iamBusy, "Setting keyword search filters to default");
        }

        #endregion

        #region Commands
        public DelegateCommand ExpandFiltersCommand { get; set; }

        #region clear selections
        public DelegateCommand ClearAllSelections { get; set; }
        public DelegateCommand SearchCommand { get; set; }
        public DelegateCommand ClearGeoSelections { get; set; }

        public DelegateCommand ClearSourceSelections { get; set; }

        public DelegateCommand ClearConceptSelections { get; set; }

        public DelegateCommand ClearFrequencySelections { get; set; }

        public DelegateCommand ClearSeriesTypeSelections { get; set; }
        #endregion

        public DelegateCommand HelpCommand { get; set; }

        #endregion

        #region busy indicator
        private bool _busyIndicatorVisible;
        /// <summary>
        /// Number of operations that reported busy and have not yet reported done; guarded by
        /// lock(this) in ShowHideBusyIndicator.
        /// </summary>
        private int _busyIndicatorCount;
        private ISearchModel _search;
        private readonly ISearchModelValidator _searchModelValidator;
        private readonly IAsyncCount _asyncCount;
        private readonly ISelectionConverter _selectionConverter;
        private readonly ISearchService _searchService;
        private readonly IEventAggregator _eventAggregator;
        private readonly ISearchView _view;
        private readonly IClassificationLoaderService _classificationLoaderService;
        /// <summary>
        /// Latest visibility request; written under _backgroundWork in UpdateVisibility and
        /// compared by DoWork and WorkCompleted to detect newer requests.
        /// </summary>
        private UpdateClassificationVisibilityRequest _backgroundRequest;
        private readonly BackgroundWorker _worker;
        private bool _filtersVisible;
        private ITreeHelper _treeHelper;

        public bool FiltersVisible
        {
            get { return _filtersVisible; }
            set
            {
                if (value == _filtersVisible)
                    return;
                _filtersVisible = value;
                OnPropertyChanged("FiltersVisible");
            }
        }

        public bool BusyIndicatorVisible
        {
            get { return _busyIndicatorVisible; }
            set
            {
                if (value == _busyIndicatorVisible)
                    return;
                _busyIndicatorVisible = value;
                OnPropertyChanged("BusyIndicatorVisible");
            }
        }

        private void ShowHideBusyIndicator(BusyIndicatorEventArgs args)
        {
            if (args == null)
                throw new ArgumentNullException("args");

            lock (this)
            {
                // Each start adds one and each stop removes one, so the indicator stays visible
                // until every started operation has stopped: two starts give 2, one stop leaves 1
                // and still visible, the second stop gives 0 and hides it.
                _busyIndicatorCount += args.IamBusy ? 1 : -1;
                // A count below zero means a stop arrived without its start; it is logged and the
                // indicator stays hidden.
                if (_busyIndicatorCount < 0)
                    Log.DebugFormat("{0}: busy indicator count below zero", args.Operation ?? "Unknown operation");
                BusyIndicatorVisible = _busyIndicatorCount > 0;
            }
        }

        private static BusyIndicatorEventArgs GetArgs(bool iamBusy, string operation)
        {
            return new BusyIndicatorEventArgs { IamBusy = iamBusy, Operation = operation };
        }

        /// <summary>
        /// Same help id that HelpAction publishes.
        /// </summary>
        public int HelpId
        {
            get { return HelpIds.BrowserSearch; }
        }

        #endregion
    }
}
