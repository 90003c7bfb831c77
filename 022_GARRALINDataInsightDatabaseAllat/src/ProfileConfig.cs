/*
 * XML shape of the profile file: two string arrays for column order and visible columns, each
 * written as a wrapper element that holds one column element per entry.
 */
namespace GARRALIN.DataInsight.Database.Allatia.Configuration
{
    [System.Xml.Serialization.XmlRoot("config", Namespace = "", IsNullable = false)]
    public class ProfileConfig
    {
        [System.Xml.Serialization.XmlArray("columnsOrder")]
        [System.Xml.Serialization.XmlArrayItem("column", IsNullable = false)]
        public string[] ColumnsOrder { get; set; }

        [System.Xml.Serialization.XmlArray("visibleColumns")]
        [System.Xml.Serialization.XmlArrayItem("column", IsNullable = false)]
        public string[] VisibleColumns { get; set; }
    }
}
