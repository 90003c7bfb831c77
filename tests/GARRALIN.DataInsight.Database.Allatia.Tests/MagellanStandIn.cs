using System;
using System.Diagnostics;
using System.IO;
using GARRALIN.DataInsight.Database.Allatia.Configuration;
using Xunit;

// The tests share the configuration files of the user's application-data folder.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace GARRALIN.DataInsight.Database.Allatia.Tests
{
    /// <summary>
    /// Serves the Magellan API stand-in over https with a certificate made here and added to
    /// Mono's trust store, and writes the configuration files that point the extension at it.
    /// </summary>
    internal static class MagellanStandIn
    {
        public static readonly string Address = Start();

        private static string Start()
        {
            var folder = Path.Combine(Path.GetTempPath(), "magellan-api-cert");
            Directory.CreateDirectory(folder);
            var cer = Path.Combine(folder, "magellan.cer");
            var pvk = Path.Combine(folder, "magellan.pvk");
            if (!File.Exists(cer) || !File.Exists(pvk))
                Run("makecert", string.Format("-r -n CN=127.0.0.1 -sv \"{0}\" \"{1}\"", pvk, cer));
            var pem = Path.Combine(folder, "magellan.pem");
            File.WriteAllText(pem, "-----BEGIN CERTIFICATE-----\n" + Convert.ToBase64String(File.ReadAllBytes(cer), Base64FormattingOptions.InsertLineBreaks)
                + "\n-----END CERTIFICATE-----\n");
            Run("cert-sync", string.Format("--user \"{0}\"", pem));
            return DataServices.Server.StartHttps(cer, pvk) + "magellan-api/";
        }

        private static void Run(string program, string arguments)
        {
            using (var process = Process.Start(new ProcessStartInfo(program, arguments) { UseShellExecute = false, RedirectStandardOutput = true }))
            {
                process.StandardOutput.ReadToEnd();
                process.WaitForExit();
            }
        }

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
