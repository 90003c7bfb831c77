/*
 * Typed per-environment settings, after ToSection has filled a blank application name or blank
 * URLs with defaults.
 */
namespace GARRALIN.DataInsight.Database.Allatia.Configuration
{
    public class EnvironmentConfigSection
    {
        public string MagellanProxyServiceUrl { get; set; }
        public string MagellanApiServiceUrl { get; set; }
        public string ApplicationName { get; set; }
        public string BillingCode { get; set; }
    }
}
