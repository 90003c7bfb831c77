using System;
using System.IO;
using GARRALIN.DataInsight.Database.Allatia.Configuration;
using Xunit;

// The tests share this assembly's application-data folder (see IsolatedApplicationData).
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace GARRALIN.DataInsight.Database.Allatia.Tests
{
    /// <summary>
    /// Serves the Magellan API stand-in over https (the stand-in trusts its own certificate in
    /// Mono's store), and writes the configuration files that point the extension at it.
    /// </summary>
    internal static class MagellanStandIn
    {
        public static readonly string Address = DataServices.Server.StartHttps() + "magellan-api/";

        /// <summary>
        /// The common file (default environment) and that environment's file, pointing at the
        /// stand-in; the profile is left to be written with its defaults.
        /// </summary>
        public static void WriteConfig()
        {
            Directory.CreateDirectory(Path.GetDirectoryName(PathRetriever.GetCommonConfigFilePath()));
            File.Delete(PathRetriever.GetProfileConfigFilePath());
            File.WriteAllText(PathRetriever.GetCommonConfigFilePath(),
                "<config><useProxy>False</useProxy><detectProxySettings>False</detectProxySettings><timeout>120</timeout>" +
                "<connectionTimeout>30</connectionTimeout><seriesPerEViewsRead>50</seriesPerEViewsRead></config>");
            File.WriteAllText(PathRetriever.GetEnvironmentConfigFilePath(null),
                "<config><magellanProxyServiceUrl>" + Address.Replace("magellan-api/", "magellan-proxy/") + "</magellanProxyServiceUrl><magellanApiServiceUrl>" +
                Address + "</magellanApiServiceUrl><applicationName>EViews</applicationName></config>");
        }
    }
}
