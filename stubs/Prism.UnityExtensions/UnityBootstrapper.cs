// Stand-in for Prism 4's Unity bootstrapper (Prism is not served; see ../Prism/Events.cs).
// Run goes in Prism's order: module catalog, container with the shared services, service locator,
// shell with its regions, InitializeShell, then the modules.
using System;
using System.Windows;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.Modularity;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.ServiceLocation;
using Microsoft.Practices.Unity;

namespace Microsoft.Practices.Prism.UnityExtensions
{
    public abstract class UnityBootstrapper
    {
        protected IUnityContainer Container { get; private set; }

        protected IModuleCatalog ModuleCatalog { get; private set; }

        protected DependencyObject Shell { get; set; }

        public void Run()
        {
            // Prism builds the catalog through an overridable CreateModuleCatalog; this stub
            // always makes a plain ModuleCatalog, so only ConfigureModuleCatalog can shape it.
            ModuleCatalog = new ModuleCatalog();
            ConfigureModuleCatalog();

            Container = new UnityContainer();
            ConfigureContainer();

            var locator = new UnityServiceLocator(Container);
            ServiceLocator.SetLocatorProvider(() => locator);

            Shell = CreateShell();
            if (Shell != null)
            {
                RegionManager.SetRegionManager(Shell, Container.Resolve<IRegionManager>());
                RegionManager.UpdateRegions();
                InitializeShell();
            }

            Container.Resolve<IModuleManager>().Run();
        }

        protected virtual void ConfigureModuleCatalog()
        {
        }

        protected virtual void ConfigureContainer()
        {
            Container.RegisterInstance<IUnityContainer>(Container);
            Container.RegisterInstance<IModuleCatalog>(ModuleCatalog);
            // Prism adds these defaults only when the type is not yet registered; this stub
            // registers them every time.
            Container.RegisterType<IEventAggregator, EventAggregator>(new ContainerControlledLifetimeManager());
            Container.RegisterType<IRegionManager, RegionManager>(new ContainerControlledLifetimeManager());
            Container.RegisterType<IModuleManager, ModuleManager>(new ContainerControlledLifetimeManager());
        }

        protected abstract DependencyObject CreateShell();

        protected virtual void InitializeShell()
        {
        }
    }

    public static class UnityContainerHelper
    {
        /// <summary>The resolved instance, or the default when the container cannot build it.</summary>
        public static T TryResolve<T>(this IUnityContainer container)
        {
            try
            {
                return (T)container.Resolve(typeof(T));
            }
            catch (Exception)
            {
                return default(T);
            }
        }
    }
}
