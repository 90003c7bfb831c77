namespace GARRALIN.DataInsight.Database.Allatia.Configuration
{
     /// <summary>
     /// Proxy settings with every field held as a string, including the redirect and keep-alive
     /// flags.
     /// </summary>
     public class ProxyConfig
    {
        public string Server { get; set; }
        public string Port { get; set; }
        public string Username { get; set; }
        public string Password { get; set; }
        public string EnableProxyRedirect { get; set; }
        public string DisableKeepAlive { get; set; }
    }
}
