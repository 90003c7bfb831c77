using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using Browser.Infrastructure;
using GARRALIN.DataInsight.Database.Allatia.Configuration;
using GARRALIN.DataInsight.Database.Allatia.Contracts;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.ServiceLocation;
using Microsoft.Practices.Unity;
using Models;
using Models.Classification;
using Models.ResultsFilter;
using Xunit;

// The tests share the configuration and cache files of the user's application-data folder and
// the Magellan client's static connection.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Magellan.Tests
{
    /// <summary>
    /// The browser's container as its bootstrapper and modules fill it (configuration, the
    /// Magellan module, and the few registrations of the search and results modules these
    /// services rest on), against the Magellan proxy stand-in served over https.
    /// </summary>
    internal static class Browser
    {
        public static readonly string Address = DataServices.Server.StartHttps() + "magellan-proxy/";

        /// <summary>The command line the extension starts the browser with.</summary>
        private class CommandLine : ICommandLineRetriever
        {
            public string Text;

            public string GetCommandLine(Process process)
            {
                return Text;
            }
        }

        public class Issues : IConfigIssuesReporter
        {
            public readonly List<IConfigIssue> Reported = new List<IConfigIssue>();

            public void Report(IList<IConfigIssue> issues)
            {
                Reported.AddRange(issues);
            }
        }

        public static IUnityContainer Container(string user = "anna", string password = "north7", IServiceGARRALINDatabaseAllatia host = null)
        {
            WriteConfig();
            var container = new UnityContainer();
            container.RegisterType<IConfigIssuesReporter, Issues>(new ContainerControlledLifetimeManager());
            container.RegisterType<IProfileConfigBuilder, ProfileConfigBuilder>();
            container.RegisterType<ICommonConfigBuilder, CommonConfigBuilder>();
            container.RegisterType<IEnvironmentConfigBuilder, EnvironmentConfigBuilder>();
            container.RegisterType<IEnvironmentHelper, EnvironmentHelper>();
            container.RegisterType<IConfigSerializer<CommonConfig>, ConfigSerializer<CommonConfig>>();
            container.RegisterType<IConfigSerializer<EnvironmentConfig>, ConfigSerializer<EnvironmentConfig>>();
            container.RegisterType<IConfigSerializer<ProfileConfig>, ConfigSerializer<ProfileConfig>>();
            container.RegisterType<IConfigFileAccess, ConfigFileAccess>(new ContainerControlledLifetimeManager());
            container.RegisterType<IConfigProvider, ConfigProvider>(new ContainerControlledLifetimeManager());
            container.Resolve<IConfigProvider>().Load();
            container.RegisterType<IEventAggregator, EventAggregator>(new ContainerControlledLifetimeManager());
            ServiceLocator.SetLocatorProvider(() => new UnityServiceLocator(container));

            new MagellanModule(container).Initialize();
            // WMI, which the module's retriever asks, is not there under Mono.
            container.RegisterInstance<ICommandLineRetriever>(new CommandLine { Text = "Browser.exe -u \"" + user + "\" -p \"" + password + "\"" });
            // What the search and results modules register for these services.
            container.RegisterType<ITreeHelper, TreeHelper>(new ContainerControlledLifetimeManager());
            container.RegisterType<IResultsFilter, ResultsFilter>();
            container.RegisterType<IResultsModel, ResultsModel>();
            container.RegisterType<EViews.ITimeSeriesToEViewsExporter, EViews.TimeSeriesToEViewsExporter>();
            container.RegisterType<EViews.IAllatiaContextAccessor, EViews.AllatiaContextAccessor>();
            // The extension's end of the pipe, which the host process holds.
            if (host != null) container.RegisterInstance(host);
            return container;
        }

        /// <summary>The common file and the default environment's file, pointing the browser at the stand-in.</summary>
        private static void WriteConfig()
        {
            Directory.CreateDirectory(Path.GetDirectoryName(PathRetriever.GetCommonConfigFilePath()));
            File.WriteAllText(PathRetriever.GetCommonConfigFilePath(),
                "<config><useProxy>False</useProxy><detectProxySettings>False</detectProxySettings><timeout>120</timeout>" +
                "<connectionTimeout>30</connectionTimeout><seriesPerEViewsRead>50</seriesPerEViewsRead></config>");
            File.WriteAllText(PathRetriever.GetEnvironmentConfigFilePath(null),
                "<config><magellanProxyServiceUrl>" + Address + "</magellanProxyServiceUrl><magellanApiServiceUrl>" +
                Address.Replace("magellan-proxy/", "magellan-api/") + "</magellanApiServiceUrl><applicationName>EViews</applicationName></config>");
        }
    }
}
