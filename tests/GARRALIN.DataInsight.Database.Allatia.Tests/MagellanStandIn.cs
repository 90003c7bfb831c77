using System;
using System.Collections;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using GARRALIN.DataInsight.Database.Allatia.Configuration;
using Xunit;

// The tests share this assembly's application-data folder (see IsolatedApplicationData).
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace GARRALIN.DataInsight.Database.Allatia.Tests
{
    /// <summary>
    /// Serves the Magellan API stand-in over https with a certificate made here and added to
    /// Mono's trust store, and writes the configuration files that point the extension at it.
    /// </summary>
    internal static class MagellanStandIn
    {
        public const string Subject = "CN=127.0.0.1, O=Magellan API stand-in";

        public static readonly string Address = Start();

        private static string Start()
        {
            // Where the README's start steps make it too, beside the per-port copies that Mono's HttpListener reads.
            var folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), ".mono", "httplistener");
            Directory.CreateDirectory(folder);
            var cer = Path.Combine(folder, "magellan-api.cer");
            var pvk = Path.Combine(folder, "magellan-api.pvk");
            if (!File.Exists(cer) || !File.Exists(pvk))
                Run("makecert", string.Format("-r -n \"" + Subject + "\" -sv \"{0}\" \"{1}\"", pvk, cer));
            Trust(cer);
            return DataServices.Server.StartHttps(cer, pvk) + "magellan-api/";
        }

        /// <summary>
        /// Adds the certificate to the current user's trusted roots in Mono's store (through
        /// Mono.Security), in place of one made by an earlier run.
        /// </summary>
        private static void Trust(string cer)
        {
            var security = Assembly.Load("Mono.Security, Version=4.0.0.0, Culture=neutral, PublicKeyToken=0738eb9f132ed756");
            var certificateType = security.GetType("Mono.Security.X509.X509Certificate");
            var certificate = Activator.CreateInstance(certificateType, File.ReadAllBytes(cer));
            var stores = security.GetType("Mono.Security.X509.X509StoreManager").GetProperty("NewCurrentUser").GetValue(null);
            var trusted = stores.GetType().GetProperty("TrustedRoot").GetValue(stores);
            var subject = certificateType.GetProperty("SubjectName");
            foreach (var earlier in ((IEnumerable)trusted.GetType().GetProperty("Certificates").GetValue(trusted)).Cast<object>().ToList())
                if (Equals(subject.GetValue(earlier), subject.GetValue(certificate)))
                    trusted.GetType().GetMethod("Remove", new[] { certificateType }).Invoke(trusted, new[] { earlier });
            trusted.GetType().GetMethod("Import", new[] { certificateType }).Invoke(trusted, new[] { certificate });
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
