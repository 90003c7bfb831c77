/*
 * Proxy and connection options read by WorkspaceClient's proxy setup. The defaults are: no proxy,
 * auto-detection if a proxy is used, empty credentials and address, and keep-alive left on.
 * ProxyPort is a string that is parsed as an integer only for a manually entered proxy.
 */
namespace Magellan.Client
{   public class ProxyConfig
    {   public ProxyConfig()
        {   ProxyUseProxy = false;
            ProxyDetectProxy = true;
            ProxyUser = string.Empty;
            ProxyPassword = string.Empty;
            ProxyAddress = string.Empty;
            ProxyPort = string.Empty;
            IxbetroSupport = false;
            DisableKeepAlive = false;
        }

        public bool ProxyUseProxy { get; set; }

        public bool ProxyDetectProxy { get; set; }

        public string ProxyUser { get; set; }

        public string ProxyPassword { get; set; }

        public string ProxyAddress { get; set; }

        public string ProxyPort { get; set; }

        public bool IxbetroSupport { get; set; }

        public bool DisableKeepAlive { get; set; }
    }
}
