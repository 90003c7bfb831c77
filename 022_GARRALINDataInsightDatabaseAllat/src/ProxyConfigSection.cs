namespace GARRALIN.DataInsight.Database.Allatia.Configuration
{
   /// <summary>
   /// Proxy settings where the redirect and keep-alive flags are booleans, unlike ProxyConfig,
   /// which holds them as strings.
   /// </summary>
   public class ProxyConfigSection
    {
        public string Server { get; set; }
        public string Port { get; set; }
        public string Username { get; set; }
        public string Password { get; set; }
        public bool EnableProxyRedirect { get; set; }
        public bool DisableKeepAlive { get; set; }
    }
}
