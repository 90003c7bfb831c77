/*
 * XML shape of the common config file, with a root config element and no namespace. Every setting
 * is kept as raw text, so a bad value still loads and can be checked and replaced by a default
 * later.
 */
using System.Xml.Serialization;

namespace GARRALIN.DataInsight.Database.Allatia.Configuration
{
    [XmlRoot("config", Namespace = "", IsNullable = false)]
    public class CommonConfig
    {
        [XmlElement("environment")]
        public string Environment { get; set; }

        [XmlElement("useProxy")]
        public string UseProxy { get; set; }

        [XmlElement("detectProxySettings")]
        public string DetectProxySettings { get; set; }

        [XmlElement("proxySettings")]
        public ProxyConfig ProxySettings { get; set; }

        [XmlElement("timeout")]
        public string Timeout { get; set; }

        [XmlElement("connectionTimeout")]
        public string ConnectionTimeout { get; set; }

        [XmlElement("seriesPerEViewsRead")]
        public string SeriesPerEViewsRead { get; set; }
    }
}
