using System;

namespace LANBEFEN.Timeseries
{
	/// <summary>
    /// Contains what get defined from FAVORITES attributes, and then holds the values collected 
    /// from tree MEXes and utilized to compile the queries for downloads.
    /// </summary>
    [Serializable()]
    public class NavigationAttributes : ICloneable
	{
        string m_concept;
        string m_geography;
        string m_industry;
        string m_source;
        string[]m_sources;
        string[]m_sourceIds;
        int		m_company;
        string m_product;

		/// <summary>
		/// m_sourceIds is not reset here, so it stays null on a new instance, the same as
		/// m_sources.
		/// </summary>
		void default_initialization()
		{
        	m_concept = "";
        	m_geography = "";
        	m_industry = "";
        	m_source = "";
            m_sources = null;
            m_company = 0;
			m_product = "";
		}

		/// <summary>
		/// Constructor
		/// </summary>
        public NavigationAttributes()
		{
			default_initialization();
        }

        /// <summary>
        /// Attribute: concept
        /// </summary>
        public string concept
        {
        	set { m_concept = value; }
        	get { return m_concept; }
		}

        /// <summary>
        /// Attribute: geography
        /// </summary>
        public string geography
        {
			set	{ m_geography = value; }
			get	{ return m_geography; }
		}

        /// <summary>
        /// Attribute: industry
        /// </summary>
        public string industry
        {
			set	{ m_industry = value; }
			get	{ return m_industry; }
		}

        /// <summary>
        /// Attribute: source
        /// </summary>
        public string source
        {
			set	{ m_source = value; }
			get	{ return m_source; }
		}

        /// <summary>
        /// Attribute: sources
        /// Note:  Compile OLAP queries using these names as the sources
        /// </summary>
        public string[]sources
        {
			set	{ m_sources = value; }
			get	{ return m_sources; }
		}

        /// <summary>
        /// Attribute: sourceIds
        /// Note:  Compile OLAP queries using the Id form of these names as the sources
        /// </summary>
        public string[] sourceIds
        {
            set { m_sourceIds = value; }
            get { return m_sourceIds; }
        }

        /// <summary>
        /// Attribute: company
        /// </summary>
        public int company
        {
			set	{ m_company = value; }
			get	{ return m_company; }
		}

        /// <summary>
        /// Attribute: product
        /// </summary>
        public string product
        {
			set	{ m_product = value; }
			get	{ return m_product; }
		}

		/// <summary>
		/// Method: Clone to copy of self
		/// </summary>
		/// <returns></returns>
		public object Clone()
		{
			// Shallow copy: the sources and sourceIds arrays are shared with the original, so
			// changing an element through the clone also changes it in the source object.
			NavigationAttributes na = new NavigationAttributes();
			na.concept		= concept;
			na.geography	= geography;
			na.industry		= industry;
			na.source		= source;
			na.sourceIds	= sourceIds;
			na.sources		= sources;
			na.company		= company;
			na.product		= product;

			return na;
		}
	}
}
