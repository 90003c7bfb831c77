/*
 * Search result that also carries the matching time series collection. A flag marks when that
 * collection was cut short. The count, message and list come from SearchResult.
 */
using System;
using System.Xml.Serialization;
using LANBEFEN.Timeseries;

namespace LANBEFEN.Persistence.Search
{

    /// <summary>
    /// XmlInclude registers RankedTimeseriesId and Timeseries so XmlSerializer can handle them in
    /// the inherited untyped list.
    /// </summary>
    [Serializable(), 
    XmlInclude(typeof(RankedTimeseriesId)),
    XmlInclude(typeof(LANBEFEN.Timeseries.Timeseries))]
    public class SearchIndex : SearchResult
    {
        #region PRIVATE DATA

        LANBEFEN.Timeseries.TimeseriesCollection m_series;
        bool m_seriesTruncated; // when true, m_series is incomplete


        // Init fields to default values
        void default_initialization()
        {
            m_series = new TimeseriesCollection();
            m_seriesTruncated = false;
        }

        #endregion


        #region PUBLIC METHODS
        public SearchIndex() 
        { 
            default_initialization(); 
        }

        #endregion

        #region PROPERTIES

        public LANBEFEN.Timeseries.TimeseriesCollection series { get { return m_series; } set { m_series = value; } }

        public bool seriesTruncated { get { return m_seriesTruncated; } set { m_seriesTruncated = value; } }

        #endregion

        /// <summary>
        /// Passes straight through to the collection's count. The series property has a public
        /// setter, so this needs series to be non-null.
        /// </summary>
        public Int32 series_count()
        {
            return series.count();
        }

    }//SearchIndex
}//LANBEFEN.Persistence.Search
