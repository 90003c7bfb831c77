/*
 * Sets up the Prism/Unity composition for the browser. CreateShell resolves the main window from
 * the container. InitializeShell loads configuration, sets up logging, registers the search view
 * and shows the window, and ConfigureModuleCatalog lists the modules Prism loads. The config
 * provider is registered as a container singleton, so the instance loaded at startup is the one
 * whose profile Exit saves. Exit, called from App.OnExit, stores the results column order, saves
 * the profile and logs out of the Magellan proxy once its module has reached the Initialized
 * state.
 */
using System;
using ExcepptionBox;
using Magellan.Proxy;
using Magellan;
using Microsoft.Practices.Prism.Modularity;
using Microsoft.Practices.Unity;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Prism.UnityExtensions;
using Models.SearchBrowser;
using Services;
using System.Windows;
using log4net;
using log4net.Config;
using log4net.Util;
using System.Reflection;
using keyword_search_new;
using search_results;
using GARRALIN.DataInsight.Database.Allatia.Configuration;
using GARRALIN.DataInsight.Database.Allatia.Contracts;
using SeriesGraphPreview;
using SeriesGraphPreview.Views;
using Browser.Infrastructure;
using Microsoft.Practices.Prism;

namespace Browser
{
    public class Bootstrapper : UnityBootstrapper
    {
        /// <summary>
        /// This comes from the command line; true makes InitializeShell show the main window
        /// minimized.
        /// </summary>
        private readonly bool _startAsInactive;
        private Shell _shell;
        /// <summary>
        /// Kept so that Exit can check whether this module reached the Initialized state before it
        /// logs out.
        /// </summary>
        private ModuleInfo _magellanModule;
        private static readonly log4net.ILog Log = log4net.LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        public Bootstrapper() : this(false) { }

        public Bootstrapper(bool startAsInactive)
        {
            _startAsInactive = startAsInactive;
        }

        protected override DependencyObject CreateShell()
        {
            // Resolving Shell also builds its ModuleManager, UserMessages and BrowserHelp
            // dependencies, and their constructors subscribe to event-aggregator events.
            _shell = Container.Resolve<Shell>();
            return _shell;
        }

        protected override void InitializeShell()
        {
            base.InitializeShell();

            // This runs before the window is shown, so configuration is already loaded and
            // SelectItem is already registered with the search region when the UI appears.
            InitLogger();
            Log.Info("------------ Application Bootstraper Init -----------------");

            Application.Current.MainWindow = (Window)Shell;
            Application.Current.MainWindow.WindowState = _startAsInactive ? WindowState.Minimized : WindowState.Normal;
            Application.Current.MainWindow.Show();

            // Polls every 200 ms, with no upper limit, until the process reports a main window
            // handle. Refresh is needed because Process caches MainWindowHandle. A later launch's
            // RunAppOnce reads this handle to show or close this instance.
            var current = System.Diagnostics.Process.GetCurrentProcess();
            while (current.MainWindowHandle == IntPtr.Zero)
            {
                System.Threading.Thread.Sleep(200);
                current.Refresh();
            }
        }

        private void InitLogger()
        {
            // Env gets an empty value for the first XmlConfigurator pass, before configuration is
            // loaded; it is set again once the environment code is known.
            ThreadContext.Properties["Env"] = string.Empty;
            XmlConfigurator.Configure();

            Container.RegisterType<IConfigIssuesReporter, ConfigIssuesReporter>();
            Container.RegisterType<IProfileConfigBuilder, ProfileConfigBuilder>();
            Container.RegisterType<ICommonConfigBuilder, CommonConfigBuilder>();
            Container.RegisterType<IEnvironmentConfigBuilder, EnvironmentConfigBuilder>();
            Container.RegisterType<IEnvironmentHelper, EnvironmentHelper>();
            Container.RegisterType<IConfigSerializer<CommonConfig>, ConfigSerializer<CommonConfig>>();
            Container.RegisterType<IConfigSerializer<EnvironmentConfig>, ConfigSerializer<EnvironmentConfig>>();
            Container.RegisterType<IConfigSerializer<ProfileConfig>, ConfigSerializer<ProfileConfig>>();
            // Both registrations are singletons, so every resolve returns the same ConfigProvider,
            // and the one loaded below is the one Exit later saves.
            Container.RegisterType<IConfigFileAccess, ConfigFileAccess>(new ContainerControlledLifetimeManager());
            Container.RegisterType<IConfigProvider, ConfigProvider>(new ContainerControlledLifetimeManager());

            var provider = Container.Resolve<IConfigProvider>();
            provider.Load();

            var environmentHelper = Container.Resolve<IEnvironmentHelper>();
            var commonConfigSection = provider.CommonConfig;
            var envCode = environmentHelper.GetConfigCode(commonConfigSection.Environment);

            // Example: code X gives Env ".X", and a blank code gives "". log4net is then
            // configured a second time with the updated property in place.
            ThreadContext.Properties["Env"] = envCode.IsBlank() ? string.Empty : string.Format(".{0}", envCode);
            XmlConfigurator.Configure();
            
            // SelectItem is a container singleton, so the view added to SearchRegion below is the
            // same instance on every resolve.
            Container.RegisterType<SelectItem, SelectItem>(new ContainerControlledLifetimeManager());
                      

            IRegionManager regionManager = Container.Resolve<IRegionManager>();

            regionManager.RegisterViewWithRegion(RegionNames.SearchRegion, typeof(SelectItem));
        }

        protected override void ConfigureModuleCatalog()
        {
            var magellanType = typeof(MagellanModule);
            _magellanModule = new ModuleInfo
            {
                ModuleName = magellanType.Name,
                ModuleType = magellanType.AssemblyQualifiedName,
                InitializationMode = InitializationMode.WhenAvailable
            };
            // All five modules use WhenAvailable, so Prism initializes each one while the catalog
            // is processed at startup rather than on demand.
            ModuleCatalog.AddModule(_magellanModule);

            var serviceType = typeof(ServicesModule);
            ModuleCatalog.AddModule(new ModuleInfo
            {
                ModuleName = serviceType.Name,
                ModuleType = serviceType.AssemblyQualifiedName,
                InitializationMode = InitializationMode.WhenAvailable
            });

            var searchType = typeof(SearchNewModule);
            ModuleCatalog.AddModule(new ModuleInfo
            {
                ModuleName = searchType.Name,
                ModuleType = searchType.AssemblyQualifiedName,
                InitializationMode = InitializationMode.WhenAvailable
            });

            var resultsType = typeof(ResultsModule);
            ModuleCatalog.AddModule(new ModuleInfo
            {
                ModuleName = resultsType.Name,
                ModuleType = resultsType.AssemblyQualifiedName,
                InitializationMode = InitializationMode.WhenAvailable
            });

            var graphType = typeof(SeriesGraphPreviewModule);
            ModuleCatalog.AddModule(new ModuleInfo
            {
                ModuleName = graphType.Name,
                ModuleType = graphType.AssemblyQualifiedName,
                InitializationMode = InitializationMode.WhenAvailable
            });
        }

        public void Exit()
        {
            // TryResolve yields null when a type can't be resolved, so that step is skipped
            // instead of making shutdown fail.
            var resultsView = Container.TryResolve<IResultsView>();
            if (resultsView != null)
                resultsView.StoreColumnsOrder();

            var provider = Container.TryResolve<IConfigProvider>();
            if (provider != null)
                provider.SaveProfile();

            // Logout is tried only when the Magellan module initialized; a failing logout is
            // logged and does not stop the exit.
            if (_magellanModule != null && _magellanModule.State == ModuleState.Initialized)
            {
                var proxy = Container.TryResolve<IMagellanProxy>();
                if (proxy != null)
                {
                    try
                    {
                        proxy.Logout();
                    }
                    catch (Exception ex)
                    {
                        Log.ErrorFormat("Could not log out from Magellan Proxy. {0}", ex);
                    }
                }
            }

            Log.Info("------------ Application Bootstraper Exit -----------------");
        }
    }
}
