// Stand-in for Prism 4's module catalog and module manager (Prism is not served; see ../Prism/Events.cs).
// Only what the browser's bootstrapper calls: modules are listed in a catalog, resolved through the
// container and initialized in catalog order.
using System;
using System.Collections.Generic;
using Microsoft.Practices.Unity;

namespace Microsoft.Practices.Prism.Modularity
{
    public enum InitializationMode
    {
        WhenAvailable,
        OnDemand
    }

    public enum ModuleState
    {
        NotStarted,
        Initializing,
        Initialized
    }

    public class ModuleInfo
    {
        public string ModuleName { get; set; }

        /// <summary>Assembly-qualified name of the IModule type.</summary>
        public string ModuleType { get; set; }

        public InitializationMode InitializationMode { get; set; }

        public ModuleState State { get; set; }
    }

    public interface IModuleCatalog
    {
        IEnumerable<ModuleInfo> Modules { get; }

        void AddModule(ModuleInfo moduleInfo);
    }

    public class ModuleCatalog : IModuleCatalog
    {
        private readonly List<ModuleInfo> _modules = new List<ModuleInfo>();

        public IEnumerable<ModuleInfo> Modules
        {
            get { return _modules; }
        }

        public void AddModule(ModuleInfo moduleInfo)
        {
            _modules.Add(moduleInfo);
        }
    }

    public interface IModuleManager
    {
        void Run();
    }

    /// <summary>
    /// Initializes the catalog's WhenAvailable modules in catalog order, each built by the
    /// container so that its constructor gets the container, region manager and event aggregator.
    /// </summary>
    public class ModuleManager : IModuleManager
    {
        private readonly IModuleCatalog _catalog;
        private readonly IUnityContainer _container;

        public ModuleManager(IModuleCatalog catalog, IUnityContainer container)
        {
            _catalog = catalog;
            _container = container;
        }

        public void Run()
        {
            foreach (var info in _catalog.Modules)
            {
                if (info.InitializationMode != InitializationMode.WhenAvailable || info.State != ModuleState.NotStarted)
                    continue;

                var type = Type.GetType(info.ModuleType, true);
                info.State = ModuleState.Initializing;
                var module = (IModule)_container.Resolve(type);
                module.Initialize();
                info.State = ModuleState.Initialized;
            }
        }
    }
}
