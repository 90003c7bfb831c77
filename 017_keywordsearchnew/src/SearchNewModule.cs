/*
 * Registers this module's services with the Unity container and then brings up the search screen
 * in two phases. The tree helper, validator, search view and view model get singleton lifetimes,
 * so every resolve shares one instance, while the count and selection helpers get a new instance
 * per resolve. The dictionaries provider is resolved on a background thread first. Only after that
 * finishes is the view model created, the view placed in the search region and the back-to-search
 * event raised.
 */
using System.ComponentModel;
using System.Windows.Automation.Peers;
using Browser.Infrastructure;
using keyword_search_new.ViewModels;
using keyword_search_new.Views;
using Magellan.Dictionaries;
using Microsoft.Practices.Prism;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.Modularity;
using Microsoft.Practices.Prism.Regions;
using Models;
using Microsoft.Practices.Unity;
using Models.Classification;

namespace keyword_search_new
{
    public class SearchNewModule : IModule
    {
        private readonly IUnityContainer _container;
        private readonly IRegionManager _regionManager;
        private readonly IEventAggregator _eventAggregator;

        public SearchNewModule(IUnityContainer containter, IRegionManager regionManager, IEventAggregator eventAggregator)
        {
            _container = containter;
            _regionManager = regionManager;
            _eventAggregator = eventAggregator;
        }

        public void Initialize()
        {
            _container.RegisterType<ITreeHelper, TreeHelper>(new ContainerControlledLifetimeManager());

            _container.RegisterType<ISearchModelValidator, SearchModelValidator>(new ContainerControlledLifetimeManager());

            _container.RegisterType<ISearchView, SearchView>(new ContainerControlledLifetimeManager());

            _container.RegisterType<ISearchViewModel, SearchViewModel>(new ContainerControlledLifetimeManager());

            _container.RegisterType<IAsyncCount, AsyncCount>();

            _container.RegisterType<keyword_search_new.Selections.ISelectionConverter, keyword_search_new.Selections.SelectionToRTFConverter>();
            _container.RegisterType<keyword_search_new.Selections.ISelectionsCollector, keyword_search_new.Selections.SelectionsCollector>();
            _container.RegisterType<keyword_search_new.Selections.IDocumentBuilder, keyword_search_new.Selections.DocumentBuilder>();

            using (var bw = new BackgroundWorker())
            {
                bw.DoWork += (s, e) =>
                {
                    // The result is discarded; the call only makes the container build the
                    // provider away from the calling thread.
                    _container.Resolve<IDictionariesProvider>();
                };

                // This handler runs after DoWork ends, even if DoWork threw, and e.Error is not
                // checked, so the view is registered either way.
                bw.RunWorkerCompleted += (s, e) =>
                {
                    _container.Resolve<ISearchViewModel>();
   
                    _regionManager.RegisterViewWithRegion(RegionNames.SearchRegion, typeof(ISearchView));

                    _eventAggregator.GetEvent<BackToSearchEvent>().Publish(true);
                };

                bw.RunWorkerAsync();
            }
        }
    }
}
