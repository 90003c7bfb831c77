/*
 * XML shape of a per-environment config file: two service URLs plus an application name and a
 * billing code, all plain strings, under a root config element with no namespace.
 */
using System.Xml.Serialization;

namespace GARRALIN.DataInsight.Database.Allatia.Configuration
{
    [XmlRoot("config", Namespace = "", IsNullable = false)]
    public class EnvironmentConfig
    {
        [XmlElement("magellanProxyServiceUrl")]
        public string MagellanProxyServiceUrl { get; set; }

        [XmlElement("magellanApiServiceUrl")]
        public string MagellanApiServiceUrl { get; set; }

        [XmlElement("applicationName")]
        public string ApplicationName { get; set; }

        [XmlElement("billingCode")]
        public string BillingCode { get; set; }
    }
}
