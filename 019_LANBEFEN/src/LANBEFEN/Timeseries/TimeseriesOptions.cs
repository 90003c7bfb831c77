/*
 * Holds the settings for a timeseries request: the fields and sort order wanted, the date
 * interval, an observation cap, NA handling, per-series end dates, rebase and moving-average
 * settings, and output-mode flags. The constructor runs default_initialization, which resets most
 * private options and source to their starting values. DownloadParamsEqual compares a chosen
 * subset of these options to tell whether two requests ask for the same download. XmlSerializer
 * writes the public fields and get/set properties; the end-date table has no property, so only
 * binary serialization keeps it.
 */
using System;
using System.Data.SqlClient;
using System.Collections;
using System.Xml.Serialization;


using LANBEFEN.Application;
using LANBEFEN.Persistence;
using LANBEFEN.Persistence.Search;
using LANBEFEN.Timeseries.Auxiliary;
using LANBEFEN.Timeseries.Utility;

namespace LANBEFEN.Timeseries
{
	/// <summary>
	/// Summary description for TimeseriesOptions.
	/// </summary>
	[System.Serializable]
    [XmlInclude(typeof(NumberOfPeriodsDate))]
   public class TimeseriesOptions : ITimeseriesOptionsForDbApp
	{

		/// <summary>
		/// Undefined is 0, and it is also the starting value of the source field, both from its
		/// initializer and from default_initialization.
		/// </summary>
		public enum SeriesSource
		{
			Undefined = 0,
			Server = 1,
			Local = 2
		};

		public bool bSIDownload;

		/// <summary>
		/// list of fields included in the final result
		/// </summary>
		private SearchFields m_fields;
		/// <summary>
		/// Starts null; DownloadParamsEqual dereferences it, so it must be set before that call.
		/// </summary>
		private Interval m_interval;
		private UInt64 m_maxObservations;
		private ArrayList m_sortFields;
		private bool m_padWithNA;
		/// <summary>
		/// Maps a boxed UInt64 series id to its TimeseriesDate end date; it stays null until the
		/// first addEndDate and has no property, so XmlSerializer skips it.
		/// </summary>
		private Hashtable m_endDateList;
		private bool m_reverse;
        private bool m_replaceNA;
		private bool m_ResolveMnemonics;

		/// <summary>
		/// BothMnemonics is the initial preference, and default_initialization restores it.
		/// </summary>
		private UserProfile.MnemonicPreference m_MnemonicPreference = UserProfile.MnemonicPreference.BothMnemonics;
		private string m_SeriesTypeID;

		// extended options
		private bool m_Graph;
		private bool m_GraphPreview;
		private int	m_nperMA;
		/// <summary>
		/// NaN is the starting rebase value, set both here and in default_initialization.
		/// </summary>
		private double m_RebaseValue = double.NaN;
		private bool m_RebaseFromStart;
		private TimeseriesDate m_RebaseDate1;
		private TimeseriesDate m_RebaseDate2;
		private bool m_RecalcRebaseValue;
		private bool m_SeparateDates;
		/// <summary>
		/// default_initialization does not reset this flag, so its starting value is the bool
		/// default of false.
		/// </summary>
		private bool m_VerifyInSrcTablesOnly;
		/// <summary>
		/// Starts true, unlike the other flags, and Usage likewise starts at Download.
		/// </summary>
		private bool m_RecordDataDownload = true;
	    private bool m_ViewPrint;
		private bool m_None;
		private bool m_Table;
		private TimeseriesDownloadRecord.AccessType m_Usage = TimeseriesDownloadRecord.AccessType.Download;

		/// <summary>
		/// old transformations.
		/// </summary>
		public bool index;
		/// <summary>
		/// default_initialization does not touch these public fields; their initializers and the
		/// type defaults give their starting values.
		/// </summary>
		public string index_name = "";
		public string index_description = "";
		public int baseFrequency;
		public int targetFrequency;
		public bool pch;
		public bool pchya;
		public bool pchya_ma;

		public DateTime		baseDate = DateTime.MinValue;
		public SeriesSource source = SeriesSource.Undefined;
	
		public TimeseriesOptions()
		{
			default_initialization();
		}

		private void default_initialization()
		{
			m_fields = new SearchFields();
			m_interval = null;
			m_maxObservations = 0;
			m_sortFields = new ArrayList();
			m_padWithNA = false;
			m_endDateList = null;
			m_reverse = false;
			m_replaceNA = false;
			m_ResolveMnemonics = false;
			m_SeriesTypeID = null;
			m_MnemonicPreference = UserProfile.MnemonicPreference.BothMnemonics;

			m_Graph = false;
			m_GraphPreview = false;

			m_nperMA = 0;
			m_RebaseValue = double.NaN;
			m_RebaseFromStart = false;
			m_RebaseDate1 = null;
			m_RebaseDate2 = null;
			m_RecalcRebaseValue = false;
			m_SeparateDates = false;
			m_RecordDataDownload = true;
		    m_ViewPrint = false;
			m_None = false;
			m_Table = false;
			m_Usage = TimeseriesDownloadRecord.AccessType.Download;

			source = SeriesSource.Undefined;
		}

		public SearchFields fields
		{
			get {return m_fields;}
			set {m_fields = value;}
		}

		public Interval interval
		{
			get {return m_interval;}
			set {m_interval = value;}
		}

		public UInt64 maxObservations
		{
			get {return m_maxObservations;}
			set {m_maxObservations = value;}
		}

		public ArrayList sortFields
		{
			get {return m_sortFields;}
			set {m_sortFields = value;}
		}

		public bool	padWithNA
		{
			get {return m_padWithNA;}
			set {m_padWithNA = value;}
		}

		public bool	replaceNA
		{
			get {return m_replaceNA;}
			set {m_replaceNA = value;}
		}

		public bool reverse
		{
			get {return m_reverse;}
			set {m_reverse = value;}
		}

		/// <summary>
		/// Extended options - START
		/// </summary>
		public bool Graph
		{
			get {return m_Graph;}
			set {m_Graph = value;}
		}

		#region NPER

		public bool GraphPreview
		{
			get {return m_GraphPreview;}
			set {m_GraphPreview = value;}
		}

		#endregion

		public void cleanEndDates()
		{
			m_endDateList = null;
		}

		/// <summary>
		/// Hashtable.Add throws ArgumentException when tsid is already present, so call
		/// cleanEndDates or check containsEndDate before adding the same series twice.
		/// </summary>
		public void addEndDate(UInt64 tsid, TimeseriesDate endDate)
		{
			if (m_endDateList == null)
				m_endDateList = new Hashtable();

			m_endDateList.Add(tsid, endDate);
		}

		/// <summary>
		/// Returns false both before any end date has been added and after cleanEndDates.
		/// </summary>
		public bool containsEndDate(UInt64 tsid)
		{
			if (m_endDateList == null)
				return false;

			return m_endDateList.Contains(tsid);		
		}

		/// <summary>
		/// Throws NullReferenceException when no end date has been added since construction or
		/// cleanEndDates, and returns null for an id not in the table; check containsEndDate first.
		/// </summary>
		public TimeseriesDate getEndDate(UInt64 tsid)
		{
			return (TimeseriesDate) m_endDateList[tsid];
		}

		public bool ResolveMnemonics
		{
			get {return m_ResolveMnemonics;}
			set {m_ResolveMnemonics = value;}
		}

		public String SeriesTypeID
		{
			get {return m_SeriesTypeID;}
			set {m_SeriesTypeID = value;}
		}

		public UserProfile.MnemonicPreference MnemonicPreference
		{
			get {return m_MnemonicPreference;}
			set {m_MnemonicPreference = value;}
		}


	#region NPER
		public int nperMA
		{
			get {return m_nperMA;}
			set {m_nperMA = value;}
		}

		public double RebaseValue
		{
			get {return m_RebaseValue;}
			set {m_RebaseValue = value;}
		}

		public bool RebaseFromStart
		{
			get {return m_RebaseFromStart;}
			set {m_RebaseFromStart = value;}
		}

		public bool SeparateDates
		{
			get {return m_SeparateDates;}
			set {m_SeparateDates = value;}
		}

		public TimeseriesDate RebaseDate1
		{
			get {return m_RebaseDate1;}
			set {m_RebaseDate1 = value;}
		}

		public TimeseriesDate RebaseDate2
		{
			get {return m_RebaseDate2;}
			set {m_RebaseDate2 = value;}
		}

		public bool RecalcRebaseValue
		{
			get {return m_RecalcRebaseValue;}
			set {m_RecalcRebaseValue = value;}
		}

		public bool VerifyInSrcTablesOnly
		{
			get {return m_VerifyInSrcTablesOnly;}
			set {m_VerifyInSrcTablesOnly = value;}
		}

		public bool RecordDataDownload
		{
			get {return this.m_RecordDataDownload;}
			set {this.m_RecordDataDownload = value;}
		}

	#endregion

	#region NDB-120

        public bool ViewPrint
        {
            get{return m_ViewPrint;}
            set{m_ViewPrint = value;}
        }

		public bool None
		{
			get {return m_None;}
			set {m_None = value;}
		}

		public bool Table
		{
			get {return m_Table;}
			set {m_Table = value;}
		}

		public TimeseriesDownloadRecord.AccessType Usage
		{
			get {return m_Usage;}
			set {m_Usage = value;}
		}
	#endregion
		
		/// <summary>
		/// Compares interval, Graph, GraphPreview, maxObservations, padWithNA, replaceNA,
		/// SeparateDates, nperMA and source; fields, sort order, reverse, rebase settings, end
		/// dates and the other flags are ignored, so two options that differ only in reverse
		/// compare equal.
		/// </summary>
		public bool DownloadParamsEqual(TimeseriesOptions tso)
		{
			if (tso == null)
				return false;

			// An interval missing its start or end makes the result false even when tso has the
			// same interval, and a null interval on this object throws.
			if (interval.start == null || interval.end==null || !interval.isEqual(tso.interval))
				return false;

			if (m_GraphPreview != tso.m_GraphPreview)
				return false;

			if (m_Graph != tso.m_Graph)
				return false;

			if (m_maxObservations != tso.m_maxObservations)
				return false;

			if (m_padWithNA != tso.m_padWithNA)
				return false;

			if (m_replaceNA != tso.m_replaceNA)
				return false;

			if (m_SeparateDates != tso.m_SeparateDates)
				return false;

			if (m_nperMA != tso.m_nperMA)
				return false;

			if (source != tso.source)
				return false;

			return true;
		}

	}
}
