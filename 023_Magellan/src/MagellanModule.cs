/*
 * Registers the module's services with the Unity container when Prism initializes the module.
 * Types registered with ContainerControlledLifetimeManager get one shared instance per container;
 * the rest get a new instance each time they are resolved. Unity builds objects only when they are
 * resolved, so the order of these calls does not matter as long as Initialize runs before any
 * resolution.
 */
using System;
using Browser.Infrastructure;
using GARRALIN.DataInsight.Database.Allatia.Configuration;
using Magellan.Graph;
using Magellan.Cache;
using Magellan.Dictionaries;
using Magellan.EViews;
using Magellan.MagellanSession;
using Magellan.Proxy;
using LANBEFEN.Persistence.Search;
using Magellan.Timeseries;
using Magellan.Timeseries.AttributesDecode;
using Magellan.Searching;
using Microsoft.Practices.Prism.Modularity;
using GARRALIN.DataInsight.Database.Allatia.Contracts;
using Microsoft.Practices.Unity;
using Models.Classification;
using Models.Profile;
using Models.ResultsColumns;
using ISession = Magellan.MagellanSession.ISession;
using SessionStub = Magellan.MagellanSession.SessionStub;

namespace Magellan
{
    public class MagellanModule : IModule
    {
        private IUnityContainer _container;

        /// <summary>
        /// The container is supplied by Unity and kept for Initialize.
        /// </summary>
        public MagellanModule(IUnityContainer container)
        {
            _container = container;
        }

        public void Initialize()
        {
            _container.RegisterType<IGraphPreviewSettings, GraphPreviewSettings>();

            _container.RegisterType<IGraphPreviewHelper, GraphPreviewHelper>();

            _container.RegisterType<IAllatiaInteractionCallServiceResolver, DefaultAllatiaInteractionCallServiceResolver>();
            _container.RegisterType<IServiceGARRALINDatabaseAllatia, AllatiaInteractionServiceProxy>();

            _container.RegisterType<ITimeSeriesToEViewsConverter, TimeSeriesToEViewsConverter>();

            // Converter, proxy and search service are shared, so every consumer, including
            // ClassificationLoaderService and MagellanSearchService, receives the same instance.
            _container.RegisterType<IConverter, Converter>(new ContainerControlledLifetimeManager());
            _container.RegisterType<IMagellanProxy, MagellanProxy>(new ContainerControlledLifetimeManager());
            _container.RegisterType<IMagellanSearchService, MagellanSearchService>(new ContainerControlledLifetimeManager());

            _container.RegisterType<IClassificationRetriever, ClassificationRetriever>(new ContainerControlledLifetimeManager());
            // Both retriever types are shared, so whatever the cached retriever holds lives as
            // long as the container.
            _container.RegisterType<ICachedClassificationRetriever, CachedClassificationRetriever>(new ContainerControlledLifetimeManager());
            // As a shared instance, the loader takes in the shared retriever, proxy and converter
            // once, at first resolution.
            _container.RegisterType<IClassificationLoaderService, ClassificationLoaderService>(new ContainerControlledLifetimeManager());
            
            _container.RegisterType<IDictionariesProvider, DictionariesProvider>(new ContainerControlledLifetimeManager());

            _container.RegisterType<ITimeseriesModelFactory, TimeseriesModelFactory>(new ContainerControlledLifetimeManager());
            _container.RegisterType<ITimeseriesAttributeDecoder, TimeseriesAttributeDecoder>();
            // The results model factory is transient, but the shared MagellanSearchService keeps
            // the one instance it was given.
            _container.RegisterType<IResultsModelFactory, ResultsModelFactory>();


            _container.RegisterType<ITimeseriesNameBuilder, TimeseriesNameBuilder>();
            
            _container.RegisterType<Models.Timeseries.ITimeseriesModel, Models.Timeseries.TimeseriesModel>();
            _container.RegisterType<IUserProfileModel, UserProfileModel>(new ContainerControlledLifetimeManager());
            // ISession is transient, so each resolution gets its own SessionStub.
            _container.RegisterType<ISession, SessionStub>();
            _container.RegisterType<IGlobalSettings, GlobalSettings>(new ContainerControlledLifetimeManager());
            _container.RegisterType<ISearchInResultsParameters, SearchInResultsParameters>();

            _container.RegisterType<ICommandLineRetriever, CommandLineRetriever>();
            _container.RegisterType<ICommandLineParser, CommandLineParser>();

            _container.RegisterType<IColumnsVisibility, ColumnsVisibility>();
        }
    }
}
