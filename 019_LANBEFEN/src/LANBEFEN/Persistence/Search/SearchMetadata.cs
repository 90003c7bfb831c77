using System;
using System.Collections;
using LANBEFEN.Application;
using LANBEFEN.Timeseries;
using LANBEFEN.Timeseries.Utility;

namespace LANBEFEN.Persistence.Search
{
	/// <summary>
	/// SearchMetadata class
	/// </summary>
	[Serializable()]
	public class SearchMetadata
	{
		private string m_keywords;
        private string m_keywordOption;
        /// <summary>
        /// Starts with capacity 4, which only reserves space; the list itself is empty.
        /// </summary>
        private ArrayList m_KeywordOptions;		// a list of keyword options contains the SearchOptions enum entries
		private bool m_counts;
		private User m_user;
		private bool m_related;
		private TimeseriesIdentifier m_identifier;
		private ArrayList m_classifications;
		private bool m_advanced;
		private ArrayList m_frequencies;
		private string m_mnemonicMask;
        /// <summary>
        /// Default is both mnemonics, and default_initialization sets the same value again.
        /// </summary>
        private UserProfile.MnemonicPreference m_mnemonicPreference = UserProfile.MnemonicPreference.BothMnemonics;
		/// <summary>
		/// The four date bounds are not touched by default_initialization and start as null, which
		/// means no bound.
		/// </summary>
		private TimeseriesDate m_sdData;
		private TimeseriesDate m_edData;
		private TimeseriesDate m_sdUpdate;
		private TimeseriesDate m_edUpdate;
		private bool m_canExceed;
		private bool m_ignoreLimits;
		private bool m_partial;
		private	bool m_explorer;
		private SeriesType m_type;
		private PagingControl m_paging;
		private Interval m_interval;

		/// <summary>
		/// The type of timeseries requested as part of a search
		/// </summary>
		public enum SeriesType
		{
			Unspecified		= 0,
			Historical		= 1,
			Forecast		= 2,
			Both			= 3
		}

		/// <summary>
		/// Strings start empty while the mask, identifier, classifications, paging and interval
		/// start null, so callers must handle both empty and null.
		/// </summary>
		void default_initialization()
		{
			m_keywords = "";
			m_keywordOption = "";
			m_KeywordOptions = new ArrayList(4);
			m_counts = false;
			m_user = null;
			m_related = false;
			m_identifier = null;
			// Null here, unlike frequencies, so callers must check before adding classifications.
			m_classifications = null;
			m_advanced = false;
			// Created up front because the frequencies property has no setter; callers fill this
			// list in place.
			m_frequencies = new ArrayList();
			m_mnemonicMask = null;
            m_mnemonicPreference = LANBEFEN.Application.UserProfile.MnemonicPreference.BothMnemonics;
			m_canExceed = false;
			m_ignoreLimits = false;
			m_partial = false;
			m_explorer = false;
			m_type = SeriesType.Unspecified;
			// Null means no paging control has been supplied.
			m_paging = null;
			m_interval = null;
		}

		public SearchMetadata()
		{
			default_initialization();
		}

		/// <summary>
		/// Gets and sets a list of keywords used in a search
		/// </summary>
		public string keywords
		{
			set { m_keywords = value; }
			get { return(m_keywords); }
		}

		/// <summary>
		/// Get and set flag for counts
		/// </summary>
		public bool counts
		{
			set { m_counts = value; }
			get { return(m_counts); }
		}

        /// <summary>
        /// Gets and sets the keyword option.
        /// </summary>
        public string keywordOption
        {
            set { m_keywordOption = value; }
            get { return (m_keywordOption); }
        }

        /// <summary>
		/// Gets and sets the user
		/// </summary>
		public User user
		{
			set { m_user = value; }
			get { return(m_user); }
		}

		/// <summary>
		/// Gets and sets the flag for only searching related flags
		/// This is derived in the system by a list of related classifications.
		/// </summary>
		public bool related
		{
			set { m_related = value; }
			get { return(m_related); }
		}

		/// <summary>
		/// Gets and sets the Identifier used in a search
		/// </summary>
		public TimeseriesIdentifier identifier
		{
			set { m_identifier = value; }
			get { return(m_identifier); }
		}

		/// <summary>
		/// Gets and sets the classifications used in a search
		/// </summary>
		public ArrayList classifications
		{
			set { m_classifications = value; }
			get { return(m_classifications); }
		}

		/// <summary>
		/// Gets and sets the Advanced flag
		/// </summary>
		public bool advanced
		{
			set { m_advanced = value; }
			get { return(m_advanced); }
		}

		/// <summary>
		/// Gets the Frequencies used in a search
		/// </summary>
		public ArrayList frequencies
		{
			get { return(m_frequencies); }
		}

		/// <summary>
		/// Gets and sets the mnemonic mask
		/// </summary>
		public string mnemonicMask
		{
			set { m_mnemonicMask = value; }
			get { return(m_mnemonicMask); }
		}

		/// <summary>
		/// Gets and sets the Start date of the data associated with a timeseries
		/// </summary>
		public TimeseriesDate startDateData
		{
			set { m_sdData = value; }
			get { return(m_sdData); }
		}

		/// <summary>
		/// Gets and sets the end date of the data associated with a timeseries
		/// </summary>
		public TimeseriesDate endDateData
		{
			set { m_edData = value; }
			get { return(m_edData); }
		}

		/// <summary>
		/// Gets and sets the Start date of the updates associated with a timeseries
		/// </summary>
		public TimeseriesDate startDateUpdate
		{
			set { m_sdUpdate = value; }
			get { return(m_sdUpdate); }
		}

		/// <summary>
		/// Gets and sets the end date of the updates associated with a timeseries
		/// </summary>
		public TimeseriesDate endDateUpdate
		{
			set { m_edUpdate = value; }
			get { return(m_edUpdate); }
		}

        /// <summary>
        /// Gets and sets the user's mnemonics preference
        /// </summary>
        public UserProfile.MnemonicPreference mnemonicPreference
        {
            set { m_mnemonicPreference = value; }
            get { return (m_mnemonicPreference); }
        }

		/// <summary>
		/// Gets and sets the canExceed flag of the timeseries date search arguments
		/// </summary>
		public bool canExceed
		{
			set { m_canExceed = value; }
			get { return(m_canExceed); }
		}

		/// <summary>
		/// Gets and sets the TimeseriesDate Partial flag
		/// </summary>
		public bool partial
		{
			set { m_partial = value; }
			get { return(m_partial); }
		}

		/// <summary>
		/// Gets and sets the TimeseriesDate ignore limits flag
		/// </summary>
		public bool ignoreLimits
		{
			set { m_ignoreLimits = value; }
			get { return(m_ignoreLimits); }
		}

		/// <summary>
		/// Gets and sets the explorer filter
		/// </summary>
		public bool explorer
		{
			set { m_explorer = value; }
			get { return(m_explorer); }
		}

        /// <summary>
        /// A proprty to get and set the Array of keyword options.
        /// </summary>
        public System.Collections.ArrayList KeywordOptions
		{
			set { m_KeywordOptions = value; }
			get { return(m_KeywordOptions); }
		}

		/// <summary>
		/// Type of SeriesType associated with the search meta data
		/// </summary>
		public SeriesType Type
		{
			set { m_type = value; }
			get { return(m_type); }
		}

		/// <summary>
		/// Control values for paging the search results
		/// </summary>
		public PagingControl paging
		{
			set { m_paging = value; }
			get { return(m_paging); }
		}

		public Interval interval
		{
			set { m_interval = value; }
			get { return(m_interval); }
		}
	};
}
