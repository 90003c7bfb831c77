using System;
using LANBEFEN.Persistence.Search;
using System.Collections;

namespace LANBEFEN.BaseClasses.Searching
{
    /// <summary>
    /// Bundles the search terms, the navigation query, the metadata and the results. Results stay
    /// null until they are assigned.
    /// </summary>
    [Serializable]
    public class Search
    {
        /// <summary>
        /// Default constructor
        /// </summary>
        public Search() { default_initialization(); }

        /// <summary>
        /// Retrieves or sets the fields portion of the search, i.e., the search terms (in text entry boxes)
        /// of the search
        /// </summary>
        public SearchFields fields
        {
            get { return (m_fields); }
            set { m_fields = value; }
        }

        /// <summary>
        /// Retrieves or sets the query portion of the search, i.e., the navigation and data group portions
        /// of the search
        /// </summary>
        public SearchQuery query
        {
            get { return (m_query); }
            set { m_query = value; }
        }

        /// <summary>
        /// Retrives or sets the meta data submitted with the search, e.g., whether the user want to
        /// include series
        /// </summary>
        public SearchMetadata metadata
        {
            get { return (m_metadata); }
            set { m_metadata = value; }
        }

        /// <summary>
        /// Retrieves or sets the results from the search
        /// </summary>
        public SearchResult results
        {
            get { return (m_results); }
            set { m_results = value; }
        }

        /// <summary>
        /// Initializes the member variables of the search object.
        /// </summary>
        private void default_initialization()         		
        {
            m_fields = new SearchFields();
            m_query = new SearchQuery();
            m_metadata = new SearchMetadata();
            m_results = null;
        }
                       
        /// <summary>
        /// The search parameters (based on whats entered on the search form).
        /// </summary>
        private SearchFields m_fields;
        
        /// <summary>
        /// The navigation and data group portion of the query.
        /// </summary>
        private SearchQuery m_query;
        
        /// <summary>
        ///  Search metadata - sports date range, frequency range etc.
        /// </summary>
        private SearchMetadata m_metadata;

        /// <summary>
        /// Search results.
        /// </summary>
        private SearchResult m_results;
    }
    [Serializable]
    public class SearchWithinResults
    {
        /// <summary>
        /// Starts with an empty id list and contains matching on; synonyms, fuzzy matching and
        /// stemming all start off.
        /// </summary>
        public SearchWithinResults(){timeseriesIds=new ArrayList();}
        public ArrayList timeseriesIds;
        public string keywords="";
        public bool contains=true;
        public bool synonyms=false;
        public bool fuzzy=false;
        public bool stem=false;

    }
}
