/*
 * Prism module whose Initialize registers the preview view, and the model as IGraphPreviewModel,
 * in the Unity container with container-controlled lifetime, so each resolves to one shared
 * instance per container.
 */
using Microsoft.Practices.Prism.Modularity;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using SeriesGraphPreview.ViewModels;
using SeriesGraphPreview.Views;

namespace SeriesGraphPreview
{
    public class SeriesGraphPreviewModule : IModule
    {
        private readonly IUnityContainer _container;
        private readonly IRegionManager _regionManager;

        public SeriesGraphPreviewModule(IUnityContainer containter, IRegionManager regionManager)
        {
            _container = containter;
            _regionManager = regionManager;
        }

        public void Initialize()
        {
            _container.RegisterType<GraphPreviewView>(new ContainerControlledLifetimeManager());
            _container.RegisterType<IGraphPreviewModel, GraphPreviewModel>(new ContainerControlledLifetimeManager());
        }
    }
}
