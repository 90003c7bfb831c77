using System;
using System.Xml.Serialization;

namespace ZALVINOR.DataInsight.Xml
{
    /// <summary>
    /// A user entry of banks4users: the user's name and the template it takes its banks from.
    /// </summary>
    public class user
    {
        [XmlAttribute()]
        public String name;

        [XmlAttribute()]
        public String template;
    }

    /// <summary>
    /// A bank entry of a banks4users template.
    /// </summary>
    public class bank
    {
        [XmlAttribute()]
        public String name;

        [XmlAttribute()]
        public String name2;
    }
}
