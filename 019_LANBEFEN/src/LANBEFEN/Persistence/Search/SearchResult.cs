/*
 * Serializable base result of a search: a count, an optional message, an incomplete flag and an
 * untyped result list. SearchIndex extends it with time series.
 */
using System;
using System.Collections;
using System.Xml.Serialization;
using LANBEFEN.Timeseries;

namespace LANBEFEN.Persistence.Search
{

    /// <summary>
    /// XmlInclude lets XmlSerializer write and read ConceptRankedNode entries held in the untyped
    /// list.
    /// </summary>
    [Serializable(), 
    XmlInclude(typeof(LANBEFEN.Persistence.Navigation.ConceptRankedNode))]
    /// <summary>
    /// Result of a search operation.
    /// </summary>
    public class SearchResult
    {
        #region PRIVATE DATA
        /// <summary>
        /// Set on its own through the count property; nothing here keeps it equal to list.Count.
        /// </summary>
        int m_count;
        string m_message;
        bool m_incomplete; // True if results are not complete/more results are available
        ArrayList m_list;


        // Init fields to default values
        void default_initialization()
        {
            m_count = 0;
            // Null, not empty, means no message was set.
            m_message = null;
            m_incomplete = false;
            m_list = new ArrayList();
        }
        #endregion

        #region PUBLIC METHODS

        public SearchResult() { default_initialization(); }

        #endregion

        #region PROPERTIES

        public int count { get { return m_count; } set { m_count = value; } }
        public string message { get { return m_message; } set { m_message = value; } }
        public bool incomplete { get { return m_incomplete; } set { m_incomplete = value; } }
        /// <summary>
        /// The setter accepts null, which replaces the empty list created at construction.
        /// </summary>
        public ArrayList list { get { return m_list; } set { m_list = value; } }
        #endregion

    }//SearchResult
}//LANBEFEN.Persistence.Search
