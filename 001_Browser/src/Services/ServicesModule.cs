using Browser.Infrastructure;
using Microsoft.Practices.Prism.Modularity;
using Microsoft.Practices.Unity;

namespace Services
{
    /// <summary>
    /// Registers the search service that the keyword search screen counts and searches with.
    /// </summary>
    public class ServicesModule : IModule
    {
        private readonly IUnityContainer _container;

        public ServicesModule(IUnityContainer container)
        {
            _container = container;
        }

        public void Initialize()
        {
            _container.RegisterType<ISearchService, SearchService>(new ContainerControlledLifetimeManager());
        }
    }
}
