using System;
using System.Xml.Serialization;
using System.Collections;
using LANBEFEN.Persistence.Navigation;

namespace LANBEFEN.Persistence.Search
{
    /// <summary>
    /// The first parameter of a search: data to be searched in. 
    /// </summary>
    /// <remarks>
    /// The row containing the key navigation nodes (in drop-down list or tree format) &
    /// the rows containing the RS System Data Groups.
    /// This class maintains the navigation and data group sections of the query. The name is odd
    /// because navigation and data group can be thought of as the first parameter of what's searched,
    /// i.e., the data groups or areas of the already known universe to search.
    /// </remarks>
    [Serializable]
    public class SearchQuery
    {
        private ArrayList m_selections;
        /// <summary>
        /// Tells the XML serializer the list items are ClassificationSelection objects.
        /// </summary>
        [XmlElement(Type = typeof(ClassificationSelection))]
        public ArrayList selections
        {
            get { return (m_selections); }
            set { m_selections = value; }
        }

        private string m_dataGroup;
        public string dataGroup
        {
            get { return (m_dataGroup); }
            set { m_dataGroup = value; }
        }

        private ulong[] m_dataGroups;
        public ulong[] dataGroups
        {
            get { return (m_dataGroups); }
            set { m_dataGroups = value; }
        }

        private void default_initialization()
        {
            m_selections = new ArrayList();
            m_dataGroup = null;
            m_dataGroups = null;
        }


        public SearchQuery() { default_initialization(); }

        /// <summary>
        /// A null selections list counts as zero.
        /// </summary>
        public int count()
        {
            if (selections == null)
                return 0;
            else
                return selections.Count;
        }

        /// <summary>
        /// Silently drops the selection if selections has been set to null.
        /// </summary>
        public void addSelection(ClassificationSelection sel)
        {
            if (selections != null)
                selections.Add(sel);
        }
    }
}
