/*
 * Carries proxy settings for HttpProxy.SetupHTTPProxy. The defaults turn proxy use and
 * IxbetroSupport off, so a default instance makes that method change nothing on the client.
 * Detection is on, and the strings are empty rather than null.
 */
namespace GARRALIN.DataInsight.Database.Allatia
{
    public class ProxyConfig
    {
        public ProxyConfig()
        {
            ProxyUseProxy = false;
            ProxyDetectProxy = true;
            ProxyUser = string.Empty;
            ProxyPassword = string.Empty;
            ProxyAddress = string.Empty;
            ProxyPort = string.Empty;
            IxbetroSupport = false;
        }

        public bool ProxyUseProxy { get; set; }
        public bool ProxyDetectProxy { get; set; }
        public string ProxyUser { get; set; }
        public string ProxyPassword { get; set; }
        public string ProxyAddress { get; set; }
        public string ProxyPort { get; set; }
        public bool IxbetroSupport { get; set; }
    }
}
