/*
 * Exercises the results screen's view model as the container builds it, with fakes for the view,
 * the exporter, the EViews context, the configuration and the Magellan search. CreateViewModel
 * registers the event aggregator, runs MagellanModule.Initialize, registers the fakes and resolves
 * the view model as a singleton. xUnit makes a new instance of this class for each test, so each
 * test gets fresh fakes and a fresh container. Results that arrive later are awaited with
 * five-second timeouts.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Browser.Infrastructure;
using GARRALIN.DataInsight.Database.Allatia.Configuration;
using GARRALIN.DataInsight.Database.Allatia.Contracts;
using keyword_search_new.ViewModels;
using Magellan;
using Magellan.EViews;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.ServiceLocation;
using Microsoft.Practices.Unity;
using Models;
using Models.Timeseries;
using search_results;
using search_results.ViewModels;
using Xunit;

namespace Browser.Tests
{
    /// <summary>
    /// The results screen's view model built by the container as the browser's modules register
    /// it; the view, EViews and the Magellan search are fakes.
    /// </summary>
    public class ResultsScreenTests
    {
        private readonly UnityContainer _container = new UnityContainer();
        private readonly EventAggregator _events = new EventAggregator();
        private readonly ResultsViewFake _view = new ResultsViewFake();
        private readonly ExporterFake _exporter = new ExporterFake();
        /// <summary>
        /// Starts on Belrobex names, which the first test reads back as Belrobex true and Galtavex
        /// false.
        /// </summary>
        private readonly EViewsContextFake _eviews = new EViewsContextFake { Preference = MnemonicPreference.BELROBEX };
        private readonly MagellanSearchFake _magellan = new MagellanSearchFake();
        /// <summary>
        /// Visible columns (Banks, Unit) and column order (Unit, Name) are different lists, so each
        /// assertion shows which one the view model used.
        /// </summary>
        private readonly ConfigFake _config = new ConfigFake
        {
            ProfileConfig = new ProfileConfigSection
            {
                VisibleColumns = new List<TimeSeriesAttribute> { TimeSeriesAttribute.Banks, TimeSeriesAttribute.Unit },
                ColumnsOrder = new List<TimeSeriesAttribute> { TimeSeriesAttribute.Unit, TimeSeriesAttribute.Name }
            }
        };

        private ResultsViewModel CreateViewModel()
        {
            _container.RegisterInstance<IEventAggregator>(_events);
            new MagellanModule(_container).Initialize();
            // The fakes go in after the module's Initialize, so any mapping it made for the same
            // interfaces is replaced, since Unity keeps the last registration for a type.
            _container.RegisterInstance<IResultsView>(_view);
            _container.RegisterInstance<ITimeSeriesToEViewsExporter>(_exporter);
            _container.RegisterInstance<IAllatiaContextAccessor>(_eviews);
            _container.RegisterInstance<IConfigProvider>(_config);
            _container.RegisterInstance<IMagellanSearchService>(_magellan);
            _container.RegisterType<IResultsViewModel, ResultsViewModel>(new ContainerControlledLifetimeManager());
            return (ResultsViewModel)_container.Resolve<IResultsViewModel>();
        }

        [Fact]
        public void OpensWithTheProfilesColumnsAndTheEViewsNamePreference()
        {
            var vm = CreateViewModel();

            // Building the view model puts it into the view's ViewModel property and hands the
            // profile's column order to the view.
            Assert.Same(vm, _view.ViewModel);
            Assert.Equal(new[] { TimeSeriesAttribute.Unit, TimeSeriesAttribute.Name }, _view.ColumnsOrder);
            // Banks maps to BankNamesCol and Unit to UnitCol; columns missing from the saved list,
            // such as Concept and StartDate, start hidden.
            Assert.True(vm.Columns.BankNamesCol);
            Assert.True(vm.Columns.UnitCol);
            Assert.False(vm.Columns.ConceptCol);
            Assert.False(vm.Columns.StartDateCol);
            Assert.True(vm.Belrobex);
            Assert.False(vm.Galtavex);

            vm.Columns.ConceptCol = true;
            vm.Columns.UnitCol = false;
            // After Concept is ticked and Unit unticked, storing writes Banks and Concept back
            // into the profile, in that order.
            vm.StoreVisibleColumns();
            Assert.Equal(new[] { TimeSeriesAttribute.Banks, TimeSeriesAttribute.Concept }, _config.ProfileConfig.VisibleColumns);
        }

        [Fact]
        public void WithoutSavedColumnsEveryColumnShows()
        {
            _config.ProfileConfig.VisibleColumns = null;
            var vm = CreateViewModel();

            Assert.True(vm.Columns.ConceptCol && vm.Columns.StartDateCol && vm.Columns.SeriesTypeCol && vm.Columns.KeyIndicatorCol);
        }

        [Fact]
        public void FiltersNarrowTheListAndResetBringsItBack()
        {
            var vm = CreateViewModel();
            // Series 1 has seasonal adjustment code 2 and series 2 has code 1; the NSA filter
            // below keeps only series 2.
            var sa = Rows.Series(1, 2, 1);
            var nsa = Rows.Series(2, 1, 2);
            vm.Results = Rows.Results(sa, nsa);
            Assert.Same(sa, vm.Results.CurrentFocused);

            ((Models.ResultsFilter.ResultsFilter)vm.Results.Filter).NSA = true;
            Assert.Equal(new ITimeseriesModel[] { nsa }, vm.Results.Series);
            // The focused row was filtered out, so focus moves to the remaining row.
            Assert.Same(nsa, vm.Results.CurrentFocused);

            vm.ResetFiltersCommand.Execute();
            Assert.Equal(new ITimeseriesModel[] { sa, nsa }, vm.Results.Series);
        }

        [Fact]
        public void ExportWithNothingTickedAsksForASelectionThenSelectAllExportsEveryRow()
        {
            var vm = CreateViewModel();
            var asked = 0;
            // The aggregator calls subscribers on the publishing thread, so the count is up to
            // date when Execute returns.
            _events.GetEvent<NoSeriesSelectedMessageEvent>().Subscribe(b => asked++);
            vm.Results = Rows.Results(Rows.Series(1, 2, 1), Rows.Series(2, 1, 2));

            // With no row ticked, the command publishes one message and leaves Exported null, so
            // the exporter was never called.
            vm.ExportToEViewsCommand.Execute();
            Assert.Equal(1, asked);
            Assert.Null(_exporter.Exported);

            vm.SelectAllCommand.Execute();
            vm.ExportToEViewsCommand.Execute();
            // Still 1: with every row selected no new message is sent, and both rows go to the
            // exporter in list order.
            Assert.Equal(1, asked);
            Assert.Equal(new ulong[] { 1, 2 }, _exporter.Exported.Select(s => s.SeriesId));
        }

        [Fact]
        public void SearchWithinResultsKeepsTheServersHitsAndTellsWhenThereAreNone()
        {
            var vm = CreateViewModel();
            var noResults = new System.Threading.ManualResetEventSlim();
            _events.GetEvent<SearchWithoutResultsMessageEvent>().Subscribe(b => noResults.Set());
            vm.Results = Rows.Results(Rows.Series(1, 2, 1), Rows.Series(2, 1, 2), Rows.Series(3, 2, 2));

            vm.Results.Keyword = "gdp";
            Assert.True(vm.SearchInResultsCommand.CanExecute());
            // Given as 3, 1, but a SortedSet yields 1, 3.
            _magellan.Found = new SortedSet<ulong> { 3, 1 };
            // Read before the search so the wait below can tell that ClearSorting ran again.
            var sortingCleared = _view.SortingCleared;
            vm.SearchInResultsCommand.Execute();
            // The list's sorting is reset last, once the hits are shown.
            Assert.True(System.Threading.SpinWait.SpinUntil(() => _view.SortingCleared > sortingCleared, 5000));

            // The ids of all three current rows are sent, boxed in an ArrayList, hence the
            // comparison as objects against ulong literals.
            Assert.Equal(new object[] { 1UL, 2UL, 3UL }, _magellan.SearchedIds.Cast<object>());
            Assert.Equal(new ulong[] { 1, 3 }, vm.Results.Series.Select(s => s.SeriesId));
            Assert.Equal("gdp", vm.Results.SearchedKeyword);
            // Once "gdp" has been searched and the keyword is unchanged, the command reports it
            // cannot run.
            Assert.False(vm.SearchInResultsCommand.CanExecute());

            vm.Results.Keyword = "nothing";
            _magellan.Found = new SortedSet<ulong>();
            vm.SearchInResultsCommand.Execute();
            Assert.True(noResults.Wait(5000));

            vm.ClearSearchCommand.Execute();
            Assert.Equal(3, vm.Results.Series.Count);
        }

        [Fact]
        public void ChoosingGaltavexNamesRenamesTheRowsAndTellsEViews()
        {
            var vm = CreateViewModel();
            vm.Results = Rows.Results(Rows.Series(1, 2, 1));

            vm.Galtavex = true;

            Assert.Equal("G1", vm.Results.Series[0].SeriesName);
            // The preference write is awaited through the fake's event rather than checked at
            // once.
            Assert.True(_eviews.Set.Wait(5000));
            Assert.Equal(MnemonicPreference.GALTAVEX, _eviews.Preference);
        }

        [Fact]
        public void ScreensSwitchInTheSearchRegionAndF1FollowsTheScreen()
        {
            var vm = CreateViewModel();
            var searchView = new SearchViewModelFake();
            _container.RegisterInstance<ISearchViewModel>(searchView);
            var regions = new RegionManager();
            _container.RegisterInstance(regions);
            // Points the process-wide locator at this test's container, so lookups by type made
            // through it see this test's registrations.
            ServiceLocator.SetLocatorProvider(() => new UnityServiceLocator(_container));
            regions.RegisterViewWithRegion(RegionNames.SearchRegion, typeof(ResultsViewFake));
            regions.RegisterViewWithRegion(RegionNames.SearchRegion, typeof(SearchViewModelFake));
            // Maps the concrete fake types registered with the region to this test's instances;
            // RegisterInstance infers the type from the argument.
            _container.RegisterInstance(_view);
            _container.RegisterInstance(searchView);
            regions.Regions.Add(new Region(RegionNames.SearchRegion, null));
            var helpShown = new List<int>();
            _events.GetEvent<ShowHelpEvent>().Subscribe(helpShown.Add);
            // The module manager is resolved by its class to read CurrentHelpId, the help id of
            // the screen being shown.
            var screens = _container.Resolve<ModuleManager>();
            var region = regions.Regions[RegionNames.SearchRegion];

            var results = Rows.Results(Rows.Series(1, 2, 1));
            // Publishing ShowResultsEvent hands the results to the view model and activates the
            // results view, and the help id follows the screen.
            _events.GetEvent<ShowResultsEvent>().Publish(results);
            Assert.Same(results, vm.Results);
            Assert.Same(_view, region.ActiveView);
            Assert.Equal(HelpIds.BrowserResults, screens.CurrentHelpId);

            vm.BackToSearchCommand.Execute();
            Assert.Same(searchView, region.ActiveView);
            Assert.Equal(HelpIds.BrowserSearch, screens.CurrentHelpId);

            // Help asks for the results screen's id even though the search screen is now active.
            vm.HelpCommand.Execute();
            Assert.Equal(new[] { HelpIds.BrowserResults }, helpShown);
        }

        /// <summary>Stands for the keyword search screen, which needs WPF; it is its own view.</summary>
        class SearchViewModelFake : ISearchViewModel, IHelpIdProvider, IView
        {
            /// <summary>
            /// The fake is its own view and view model: both getters return this and the setters do
            /// nothing.
            /// </summary>
            public IView View { get { return this; } set { } }
            public IViewModel ViewModel { get { return this; } set { } }
            public int HelpId { get { return HelpIds.BrowserSearch; } }
            public ISearchModel Search { get; set; }
            public void UpdateVisibility(UpdateClassificationVisibilityRequest request) { }
            public void UpdateVisibilityBlocking(Models.Classification.ClassificationName classificationName) { }
            public void UserEnteredKeyword() { }
            public void UserLeftKeyword() { }
            public void UpdateGeoSelections() { }
            public void UpdateSourceSelections() { }
            public void UpdateConceptSelections() { }
            public void UpdateFrequencySelections() { }
            public void UpdateSeriesTypeSelections() { }
            public void SetDefaultValues() { }
        }
    }
}
