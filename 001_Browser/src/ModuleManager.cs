/*
 * Switches the shared search region between the search view and the results view in response to
 * event-aggregator events. It also remembers the help topic id of the view shown last. Shell reads
 * CurrentHelpId when the help command runs, so help follows whichever of these views was activated
 * last.
 */
using System;

using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using Browser.Infrastructure;
using keyword_search_new.ViewModels;
using Models.SearchBrowser;
using Models;
using search_results;

namespace Browser
{
    public class ModuleManager
    {
        private readonly IEventAggregator _eventAggregator;
        private readonly IUnityContainer _container;
        private readonly RegionManager _regionManager;
        /// <summary>
        /// Starts at HelpIds.Default and is replaced only when the activated view model implements
        /// IHelpIdProvider; otherwise the previous id stays.
        /// </summary>
        private int _currentHelpId;

        public ModuleManager(IEventAggregator eventAggregator, IUnityContainer container, RegionManager regionManager)
        {
            _eventAggregator = eventAggregator;
            _container = container;
            _regionManager = regionManager;
            _currentHelpId = HelpIds.Default;

            SubscribeToEvents();
        }

        private void SubscribeToEvents()
        {
            _eventAggregator.GetEvent<ShowResultsEvent>().Subscribe(ShowResults);
            _eventAggregator.GetEvent<BackToSearchEvent>().Subscribe(BackToSearch);
           
        }

        private void BackToSearch(bool obj)
        {
            // Both handlers use SearchRegion, so the search and results views take turns in one
            // region, and activating a view model's View makes it the active view there.
            var region = _regionManager.Regions[RegionNames.SearchRegion];
            var viewModel = _container.Resolve<ISearchViewModel>();
            if (viewModel is IHelpIdProvider)
                _currentHelpId = (viewModel as IHelpIdProvider).HelpId;
            region.Activate(viewModel.View);
        }

        private void ShowResults(IResultsModel results)
        {
            var region = _regionManager.Regions[RegionNames.SearchRegion];
            var viewModel = _container.Resolve<IResultsViewModel>();
            viewModel.Results = results;
            if (viewModel is IHelpIdProvider)
                _currentHelpId = (viewModel as IHelpIdProvider).HelpId;
            region.Activate(viewModel.View);
        }

        public int CurrentHelpId { get { return _currentHelpId; } }
    }
}
