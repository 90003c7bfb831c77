/*
 * Typed form of the common settings produced by CommonConfigBuilder.ToSection; every field is
 * filled, with defaults in place of missing or invalid file values.
 */
namespace GARRALIN.DataInsight.Database.Allatia.Configuration
{
    public class CommonConfigSection
    {
        public ServerEnvironment Environment { get; set; }
        public bool UseProxy { get; set; }
        public bool DetectProxySettings { get; set; }
        public ProxyConfigSection ProxySettings { get; set; }
        public int Timeout { get; set; }
        public int ConnectionTimeout { get; set; }
        public int SeriesPerEViewsRead { get; set; }
    }
}
