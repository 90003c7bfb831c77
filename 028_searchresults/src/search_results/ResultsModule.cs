/*
 * Registers the results feature's filter, model, view, view model and export services with the
 * Unity container, resolves the view model at once, then attaches the results view to the search
 * region.
 */
using System.Windows;
using Microsoft.Practices.Prism.Modularity;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using Models;
using Browser.Infrastructure;
using Models.ResultsFilter;
using search_results.ViewModels;
using Magellan.EViews;


namespace search_results
{
    public class ResultsModule : IModule
    {
        private readonly IUnityContainer _container;
        private readonly IRegionManager _regionManager;

        public ResultsModule(IUnityContainer containter, IRegionManager regionManager)
        {
            _container = containter;
            _regionManager = regionManager;
        }

        #region IModule Members

        public void Initialize()
        {
            _container.RegisterType<IResultsFilter, ResultsFilter>();
            _container.RegisterType<IResultsModel, ResultsModel>();
            // Container-controlled lifetime makes the view and the view model single shared
            // instances, so the view injected into the view model is the same one placed in the
            // region.
            _container.RegisterType<IResultsView, SearchResultsControl>(new ContainerControlledLifetimeManager());
            _container.RegisterType<IResultsViewModel, ResultsViewModel>(new ContainerControlledLifetimeManager());

            // TimeSeriesToEViewsExporter
            _container.RegisterType<ITimeSeriesToEViewsExporter, TimeSeriesToEViewsExporter>();
            _container.RegisterType<IAllatiaContextAccessor, AllatiaContextAccessor>();
            // Resolving here builds the view model before the view is shown, so its column setup,
            // busy-indicator subscription and mnemonic preference loading have already run.
            _container.Resolve<IResultsViewModel>();

            _regionManager.RegisterViewWithRegion(RegionNames.SearchRegion, typeof(IResultsView));
        }

        #endregion
    }
}
