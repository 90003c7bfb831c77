/*
 * Builds the Unity container for the extension and makes it the process-wide service locator.
 * Service, IConfigProvider, ICredentials and ISettings are registered as container-controlled
 * singletons. Every resolved object, such as DatabaseManagerFacade and MagellanContextAccessor,
 * therefore shares one web service client, one loaded configuration and one set of cached
 * credentials. Every other mapping yields a new instance per resolve.
 */
using GARRALIN.DataInsight.Database.Allatia.Configuration;
using GARRALIN.DataInsight.Database.Allatia.Magellan;
using GARRALIN.DataInsight.Database.Allatia.Translators;
using Microsoft.Practices.ServiceLocation;
using Microsoft.Practices.Unity;
using GARRALIN.DataInsight.Database.Allatia.Contracts;

namespace GARRALIN.DataInsight.Database.Allatia
{
    public class AllatiaExtensionRegistry
    {
        /// <summary>
        /// Types are registered before the locator is published, so code that resolves through
        /// ServiceLocator sees a complete container. Each call creates a new container and replaces
        /// the previous locator provider.
        /// </summary>
        public static IUnityContainer InitializeContainer()
        {
            var containerObject = new UnityContainer();
            RegisterTypes(containerObject);

            var unityServiceLocator = new UnityServiceLocator(containerObject);
            ServiceLocator.SetLocatorProvider(() => unityServiceLocator);

            return containerObject;
        }

        private static void RegisterTypes(IUnityContainer container)
        {
            // With a single client instance, the URL, timeout and proxy that DatabaseManagerFacade
            // sets on it reach every other holder of the client.
            container.RegisterType<Service>(new ContainerControlledLifetimeManager());

            container.RegisterType<IConfigIssuesReporter, AllatiaConfigIssuesReporter>();
            container.RegisterType<IProfileConfigBuilder, ProfileConfigBuilder>();
            container.RegisterType<ICommonConfigBuilder, CommonConfigBuilder>();
            container.RegisterType<IEnvironmentConfigBuilder, EnvironmentConfigBuilder>();
            container.RegisterType<IEnvironmentHelper, EnvironmentHelper>();
            container.RegisterType<IConfigSerializer<CommonConfig>, ConfigSerializer<CommonConfig>>();
            container.RegisterType<IConfigSerializer<EnvironmentConfig>, ConfigSerializer<EnvironmentConfig>>();
            container.RegisterType<IConfigSerializer<ProfileConfig>, ConfigSerializer<ProfileConfig>>();
            container.RegisterType<IConfigFileAccess, ConfigFileAccess>();
            container.RegisterType<IConfigProvider, ConfigProvider>(new ContainerControlledLifetimeManager());
            container.RegisterType<ICredentials, Credentials>(new ContainerControlledLifetimeManager());
            container.RegisterType<ISettings, Settings>(new ContainerControlledLifetimeManager());
            container.RegisterType<IProcessStarter, ProcessStarter>();
            container.RegisterType<IBrowserOpener, BrowserOpener>();
            container.RegisterType<IErrorHandler, ErrorHandler>();
            container.RegisterType<IMagellanContextAccessor, MagellanContextAccessor>();
            container.RegisterType<IIdentityTranslator, IdentityTranslator>();
            container.RegisterType<IAttributeTranslator, AttributeTranslator>();
            container.RegisterType<IMagellanObjectReader, MagellanObjectReader>();
            container.RegisterType<IDatabaseManagerFacade, DatabaseManagerFacade>();
        }
    }
}
