using System;
using System.Collections;
using System.Xml;

namespace LANBEFEN.Application
{
	/// <summary>
	/// Defines the user Profile for the Lanbefen
	/// </summary>
	/// <seealso cref="IUserProfileClient.Profile"/>
	[Serializable]
	[System.Xml.Serialization.XmlInclude ( typeof( DIScreen ) )]
	[System.Xml.Serialization.XmlInclude ( typeof( DatagroupAttributeArray ) )]
	public class UserProfile
	{
		/// <summary>
		/// Resets every setting to its default. Collections that stay null here (search columns,
		/// bank and frequency lists, attributes, search operators) mean "not defined", while the
		/// historical, forecast and datagroup lists start empty, so callers must handle both.
		/// m_DIScreens is not set here and stays null.
		/// </summary>
		private void default_initialization()
		{
			m_maxSeries							= -1;
			m_maxSeriesUpperBound				= -1;
			m_srchResColumns					= null;
			m_srchResMnemonic					= MnemonicPreference.GALTAVEXMnemonic;
			m_srchResBELROBEXMnem_Frequency			= true;
			m_srchResGALTAVEXMnem_Bank				= true;
			m_srchResGALTAVEXMnem_Frequency			= true;
			m_selDataBank						= -1;
			m_selDataFrequency					= -1;
			m_conceptTreeDefGeo					= "";
			m_advSrchMnemonicMask				= MnemonicPreference.GALTAVEXMnemonic;
			m_advSechFrequencyList				= null;
			m_advSechBankList					= null;
			m_downldStartDate					= StartDateDownloadOptions.ActualDate;
			m_downldStartDatePeriods			= 1;
			// Both actual dates take the clock time at construction, so two profiles built at
			// different moments differ until the dates are set.
			m_downldStartDateActualDate			= System.DateTime.Now;
			m_downldStartDateUnits				= Timeseries.Utility.DateSpan.TimeUnits.Unspecified;
			m_downldEndDate						= EndDateDownloadOptions.ActualDate;
			m_downldEndDateActualDate			= System.DateTime.Now;
			m_downldEndDatePeriods				= 0;
			m_downldEndDateUnits				= Timeseries.Utility.DateSpan.TimeUnits.Unspecified;
			m_downldOrientation					= DownloadDataOrientation.Vertical;
			m_downldMnemonic					= MnemonicPreference.GALTAVEXMnemonic;
			m_downldBELROBEXMnem_Frequency			= true;
			m_downldGALTAVEXMnem_Bank				= true;
			m_downldGALTAVEXMnem_Frequency			= true;
			m_downldAttributes					= null;
			m_downldIncludeDates				= true;
			m_downldDatesFormat					= DownloadDateFormat.DATEFORMAT_D1;
			m_uiDatesFormat						= DownloadDateFormat.DATEFORMAT_D1;
			m_searchOperators					= null;
			m_searchOpNear_Value				= -1;
			m_BlockMemDbForCategorySearch		= false;
			m_BlockMemDbForAdvancedSearch		= false;
			m_BlockMemDbForKeywords				= false;
			m_BlockMemDbForUpdateDates			= false;
			m_UseExplorerLabel					= true;
			m_InitialScreen						= 0;
			m_InitialDatagroup					= 0;
			m_GraphPreview						= true;
			m_NewSheet							= true;
			m_ReverseDownload					= false;
			m_ReplaceNA							= false;
			m_DownloadIndividualSeries			= false;
			m_SeriesPresentation				= FavoritesSeriesPresentation.SeriesName;
			m_GraphProfile						= new GraphProfile();
			m_DIDesktopGraphProfile				= "";
			m_BlockPPVMsg						= false;
			m_HistoricalAttributes				= new System.Collections.ArrayList();
			m_ForecastAttributes				= new System.Collections.ArrayList();
			m_DatagroupAttributes				= new System.Collections.ArrayList();
			m_XmlProfile						= "";
			m_ReportEndOfPeriodDates			= false;
			// Int32.MaxValue is the default here and in the field initializer; keep the two in
			// step.
			m_tolerate							= System.Int32.MaxValue;
		}

		private	int												m_maxSeries								= -1;
		private	int												m_maxSeriesUpperBound					= -1;
		private ArrayList										m_srchResColumns;
		private MnemonicPreference								m_srchResMnemonic;
		private bool											m_srchResBELROBEXMnem_Frequency				= true;
		private bool											m_srchResGALTAVEXMnem_Bank					= true;
		private bool											m_srchResGALTAVEXMnem_Frequency				= true;
		private int												m_selDataBank							= -1;
		private int												m_selDataFrequency						= -1;
		private string											m_conceptTreeDefGeo						= "";

		private MnemonicPreference								m_advSrchMnemonicMask;
		private ArrayList										m_advSechFrequencyList;
		private ArrayList										m_advSechBankList;

		private StartDateDownloadOptions						m_downldStartDate;
		private int												m_downldStartDatePeriods;
		private System.DateTime									m_downldStartDateActualDate;
		private Timeseries.Utility.DateSpan.TimeUnits			m_downldStartDateUnits					= Timeseries.Utility.DateSpan.TimeUnits.Unspecified;
		private EndDateDownloadOptions							m_downldEndDate;
		private System.DateTime									m_downldEndDateActualDate;
		private int												m_downldEndDatePeriods;
		private Timeseries.Utility.DateSpan.TimeUnits			m_downldEndDateUnits					= Timeseries.Utility.DateSpan.TimeUnits.Unspecified;
		private DownloadDataOrientation							m_downldOrientation;
		private MnemonicPreference								m_downldMnemonic;
		private bool											m_downldBELROBEXMnem_Frequency				= true;
		private bool											m_downldGALTAVEXMnem_Bank					= true;
		private bool											m_downldGALTAVEXMnem_Frequency				= true;
		private System.Collections.ArrayList					m_downldAttributes;
		private bool											m_downldIncludeDates;
		private DownloadDateFormat								m_downldDatesFormat;
		private DownloadDateFormat								m_uiDatesFormat;
		private ArrayList										m_searchOperators;
		private int												m_searchOpNear_Value;
		private bool											m_BlockMemDbForCategorySearch;
		private bool											m_BlockMemDbForAdvancedSearch;
		private bool											m_BlockMemDbForKeywords;
		private bool											m_BlockMemDbForUpdateDates;
		private bool											m_UseExplorerLabel						= true;
		private long											m_InitialScreen;
		private int												m_InitialDatagroup;
		private bool											m_GraphPreview							= true;
		private bool											m_NewSheet								= true;
		private bool											m_ReverseDownload;
		private bool											m_ReplaceNA;
		private bool											m_DownloadIndividualSeries;
		private FavoritesSeriesPresentation						m_SeriesPresentation					= FavoritesSeriesPresentation.SeriesName;
		private System.Collections.ArrayList					m_HistoricalAttributes;
		private System.Collections.ArrayList					m_ForecastAttributes;
		private System.Collections.ArrayList					m_DatagroupAttributes;
		private System.Collections.ArrayList					m_DIScreens;
		private GraphProfile									m_GraphProfile;
		private string											m_DIDesktopGraphProfile					= "";
		private bool											m_BlockPPVMsg;
		private string											m_XmlProfile							= "";
		private bool											m_ReportEndOfPeriodDates;
		private int												m_tolerate								= System.Int32.MaxValue;

		private string											m_mas_DefaultSeriesType;

		public string Mas_DefaultSeriesType
		{
			get { return m_mas_DefaultSeriesType; }
			set { m_mas_DefaultSeriesType = value; }
		}

		public UserProfile()
		{
			// The field initializers already give most of these values; this call also sets the
			// fields that have no initializer.
			default_initialization();
		}

		/// <summary>
		/// Max number of series that can be downloaded
		/// Element maxSeries
		/// </summary>
		public int maxSeries
		{
			get
			{
				return m_maxSeries;
			}
			set
			{
				m_maxSeries = value;
			}
		}

		/// <summary>
		/// Upper bound of Max number of series that can be downloaded
		/// Element maxSeriesUpperBound
		/// </summary>
		public int maxSeriesUpperBound
		{
			get
			{
				return m_maxSeriesUpperBound;
			}
			set
			{
				m_maxSeriesUpperBound = value;
			}
		}


		/// <summary>
		/// Search results columns to display, if null, not defined
		/// Element srchResColumns
		/// </summary>
		public System.Collections.ArrayList srchResColumns
		{
			get
			{
				return m_srchResColumns;
			}
			set
			{
				m_srchResColumns = value;
			}
		}

		public MnemonicPreference srchResMnemonic
		{
			get
			{
				return m_srchResMnemonic;
			}
			set
			{
				m_srchResMnemonic = value;
			}
		}

		public bool srchResBELROBEXMnem_Frequency
		{
			get
			{
				return m_srchResBELROBEXMnem_Frequency;
			}
			set
			{
				m_srchResBELROBEXMnem_Frequency = value;
			}
		}

		public bool srchResGALTAVEXMnem_Bank
		{
			get
			{
				return m_srchResGALTAVEXMnem_Bank;
			}
			set
			{
				m_srchResGALTAVEXMnem_Bank = value;
			}
		}

		public bool srchResGALTAVEXMnem_Frequency
		{
			get
			{
				return m_srchResGALTAVEXMnem_Frequency;
			}
			set
			{
				m_srchResGALTAVEXMnem_Frequency = value;
			}
		}

		/// <summary>
		/// Bank to use in the concept tree of selected data, -1 if not specified
		/// Element selDataBank
		/// </summary>
		public int selDataBank
		{
			get
			{
				return m_selDataBank;
			}
			set
			{
				m_selDataBank = value;
			}
		}


		/// <summary>
		/// Default Geography for the concept tree whe only data of the selected Bank is involved, -1 if not specified
		/// Element selDataFrequency
		/// </summary>
		public int selDataFrequency
		{
			get
			{
				return m_selDataFrequency;
			}
			set
			{
				m_selDataFrequency = value;
			}
		}

		/// <summary>Getter and setter for <c>conceptTreeDefGeo</c>.</summary>
		public string conceptTreeDefGeo
		{
			get
			{
				return m_conceptTreeDefGeo;
			}
			set
			{
				m_conceptTreeDefGeo = value;
			}
		}

		/// <summary>
		/// Mask for the Mnemonic to display in the advanced search window, 0x1=BELROBEX, 0x2=GALTAVEX
		/// Element advSrchMnemonicMask
		/// </summary>
		public MnemonicPreference advSrchMnemonicMask
		{
			get
			{
				return m_advSrchMnemonicMask;
			}
			set
			{
				m_advSrchMnemonicMask = value;
			}
		}


		/// <summary>
		/// List of frequencies selected in the Advanced Search window
		/// </summary>
		public System.Collections.ArrayList advSechFrequencyList
		{
			get
			{
				return m_advSechFrequencyList;
			}
			set
			{
				m_advSechFrequencyList = value;
			}
		}

		/// <summary>
		/// List of banks selected in the Advanced Search window
		/// </summary>
		public System.Collections.ArrayList advSechBankList
		{
			get
			{
				return m_advSechBankList;
			}
			set
			{
				m_advSechBankList = value;
			}
		}

		/// <summary>
		/// Actual date to download or option to download the first observation date or a fix number of periods before the end date
		/// </summary>
		public StartDateDownloadOptions downldStartDate
		{
			get
			{
				return m_downldStartDate;
			}
			set
			{
				m_downldStartDate = value;
			}
		}


		public int downldStartDatePeriods
		{
			get
			{
				return m_downldStartDatePeriods;
			}
			set
			{
				m_downldStartDatePeriods = value;
			}
		}


		/// <summary>Getter and setter for <c>downldStartDateActualDate</c>.</summary>
		public System.DateTime downldStartDateActualDate
		{
			get
			{
				return m_downldStartDateActualDate;
			}
			set
			{
				m_downldStartDateActualDate = value;
			}
		}

		public Timeseries.Utility.DateSpan.TimeUnits downldStartDateUnits
		{
			get
			{
				return m_downldStartDateUnits;
			}
			set
			{
				m_downldStartDateUnits = value;
			}
		}

		/// <summary>
		/// Actual date to download or option do download the last observation date of the current date
		/// Element downldEndDate
		/// </summary>
		public EndDateDownloadOptions downldEndDate
		{
			get
			{
				return m_downldEndDate;
			}
			set
			{
				m_downldEndDate = value;
			}
		}


		/// <summary>Getter and setter for <c>downldEndDateActualDate</c>.</summary>
		public System.DateTime downldEndDateActualDate
		{
			get
			{
				return m_downldEndDateActualDate;
			}
			set
			{
				m_downldEndDateActualDate = value;
			}
		}


		public int downldEndDatePeriods
		{
			get
			{
				return m_downldEndDatePeriods;
			}
			set
			{
				m_downldEndDatePeriods = value;
			}
		}

		public Timeseries.Utility.DateSpan.TimeUnits downldEndDateUnits
		{
			get
			{
				return m_downldEndDateUnits;
			}
			set
			{
				m_downldEndDateUnits = value;
			}
		}

		/// <summary>Getter and setter for the data Oriontation downloaded</summary>
		public DownloadDataOrientation downldOrientation
		{
			get
			{
				return m_downldOrientation;
			}
			set
			{
				m_downldOrientation = value;
			}
		}

		/// <summary>
		/// Mask for the Mnemonic to Download, (0x1=BELROBEX, 0x2=GALTAVEX) if neither BELROBEX or GALTAVEX Moneonic is present the dlg is not even shown
		/// Element downldMnemonic
		/// </summary>
		public MnemonicPreference downldMnemonic
		{
			get
			{
				return m_downldMnemonic;
			}
			set
			{
				m_downldMnemonic = value;
			}
		}

		public bool downldBELROBEXMnem_Frequency
		{
			get
			{
				return m_downldBELROBEXMnem_Frequency;
			}
			set
			{
				m_downldBELROBEXMnem_Frequency = value;
			}
		}

		public bool downldGALTAVEXMnem_Bank
		{
			get
			{
				return m_downldGALTAVEXMnem_Bank;
			}
			set
			{
				m_downldGALTAVEXMnem_Bank = value;
			}
		}

		public bool downldGALTAVEXMnem_Frequency
		{
			get
			{
				return m_downldGALTAVEXMnem_Frequency;
			}
			set
			{
				m_downldGALTAVEXMnem_Frequency = value;
			}
		}

		/// <summary>
		/// List of attributes to be downloaded
		/// Element downldAttributes : Note "Timeseries Identifiers" will allways be downloaded
		/// </summary>
		public System.Collections.ArrayList downldAttributes
		{
			get
			{
				return m_downldAttributes;
			}
			set
			{
				m_downldAttributes = value;
			}
		}


		/// <summary>
		/// Flag to include dates or not, if not included, a numeral value will be returned
		/// Element downldIncludeDates
		/// </summary>
		public bool downldIncludeDates
		{
			get
			{
				return m_downldIncludeDates;
			}
			set
			{
				m_downldIncludeDates = value;
			}
		}

		/// <summary>
		/// Format used to download the dates if the downldIncludeDates is true, otherwise it has no significance. Mainly used for Excel downloads
		/// </summary>
		public DownloadDateFormat downldDatesFormat
		{
			get
			{
				return m_downldDatesFormat;
			}
			set
			{
				m_downldDatesFormat = value;
			}
		}

		/// <summary>
		/// Format used to display the dates in the UI
		/// </summary>
		public DownloadDateFormat uiDatesFormat
		{
			get
			{
				return m_uiDatesFormat;
			}
			set
			{
				m_uiDatesFormat = value;
			}
		}

		/// <summary>
		/// List of search operators as defined in SearchOperators
		/// Element SearchOperatorsArray value="Fuzzy","Near", "Soundex","Stem", "Contains" , "Synonym"
		/// If the list is null or order element is used
		/// </summary>
		public ArrayList searchOperators
		{
			get
			{
				return m_searchOperators;
			}
			set
			{
				m_searchOperators = value;
			}
		}


		/// <summary>
		/// Converts the stored operator list into distinct SearchOperators values, keeping the
		/// order in which each first appears. A null list gives null, not an empty list; an empty
		/// list gives an empty list.
		/// </summary>
		public ArrayList searchOperatorsAsEnums()
		{
			ArrayList results = null;
			if ( searchOperators != null )
			{
				results = new ArrayList();
				SearchOperators searchOperator;
				foreach ( object obj in searchOperators )
				{
					// Reset on every pass so a failed cast cannot carry the previous element's
					// value forward.
					searchOperator = SearchOperators.Contains;
					bool ok = true;
					try
					{
						// This is an unboxing cast, so an element of another type, such as a
						// string like "Near", throws and is skipped rather than parsed.
						searchOperator = ( SearchOperators ) obj;
					}
					catch
					{
						ok = false;
					}
					// Drops elements that failed the cast, and drops repeats, so a list like Near,
					// Near, Fuzzy gives Near, Fuzzy.
					if ( ok && ( !results.Contains( searchOperator ) ) )
					{
						results.Add( searchOperator );
					}
				}
			}
			return results;
		}

		/// <summary>
		/// Value for the NEAR SearchOperators (-1 if not set)
		/// Element SearchOpNear_Value
		/// </summary>
		public int searchOpNear_Value
		{
			get
			{
				return m_searchOpNear_Value;
			}
			set
			{
				m_searchOpNear_Value = value;
			}
		}
		/// <summary>
		/// How the series will be shown in the favorites' window (Series name or short label)
		/// </summary>
		public FavoritesSeriesPresentation SeriesPresentation
		{
			get
			{
				return m_SeriesPresentation;
			}
			set
			{
				m_SeriesPresentation = value;
			}
		}
		/// <summary>
		/// Returns null for any value other than SeriesName or ShortLabel, so callers that write
		/// this text must handle null.
		/// </summary>
		public string SeriesPresentationAsString()
		{
			string res = null;
			if ( SeriesPresentation == FavoritesSeriesPresentation.SeriesName )
				res = "SeriesName";
			else if ( SeriesPresentation == FavoritesSeriesPresentation.ShortLabel )
				res = "ShortLabel";
			return res;
		}

		/// <summary>
		/// Matching is exact and case-sensitive. Any other text, including null, throws rather than
		/// falling back to a default.
		/// </summary>
		public static MnemonicPreference getMnemonicPreference( string val )
		{
			switch ( val )
			{
				case "BELROBEXMnemonic":
					return MnemonicPreference.BELROBEXMnemonic;
				case "GALTAVEXMnemonic":
					return MnemonicPreference.GALTAVEXMnemonic;
				case "BothMnemonics":
					return MnemonicPreference.BothMnemonics;
				default:
					throw new System.Exception( "Not allowed string value for MnemonicPreference: " + val );
			} //end switch

		}

		/// <summary>
		/// "Unspecified" and "CurrentDate" have no text form here and throw like any unknown value.
		/// </summary>
		public static StartDateDownloadOptions getStartDateDownloadOptions( string val )
		{
			switch ( val )
			{
				case "ActualDate":
					return StartDateDownloadOptions.ActualDate;
				case "FirstObservation":
					return StartDateDownloadOptions.FirstObservation;
				case "TimePeriodFromEndDate":
					return StartDateDownloadOptions.TimePeriodFromEndDate;
				default:
					throw new System.Exception( "Not allowed string value for StartDateDownloadOptions: " + val );
			} //end switch

		}

		/// <summary>
		/// "Unspecified" has no text form here and throws like any unknown value.
		/// </summary>
		public static EndDateDownloadOptions getEndDateDownloadOptions( string val )
		{
			switch ( val )
			{
				case "ActualDate":
					return EndDateDownloadOptions.ActualDate;
				case "LastObservation":
					return EndDateDownloadOptions.LastObservation;
				case "CurrentDate":
					return EndDateDownloadOptions.CurrentDate;
				default:
					throw new System.Exception( "Not allowed string value for EndDateDownloadOptions: " + val );
			} //end switch
		}

		/// <summary>
		/// "Unspecified" has no text form here and throws like any unknown value.
		/// </summary>
		public static DownloadDataOrientation getDownloadDataOrientation( string val )
		{
			switch ( val )
			{
				case "Horizontal":
					return DownloadDataOrientation.Horizontal;
				case "Vertical":
					return DownloadDataOrientation.Vertical;
				default:
					throw new System.Exception( "Not allowed string value for DownloadDataOrientation: " + val );
			} //end switch
		}
		/// <summary>
		/// Shared by the download and UI date-format parsers, so a change here affects both
		/// settings. Unknown text, including null, throws.
		/// </summary>
		private static DownloadDateFormat getDateFormat( string val )
		{
			switch ( val )
			{
				case "DATEFORMAT_D1":
					return DownloadDateFormat.DATEFORMAT_D1;
				case "Date":
				case "DATEFORMAT_D2":
					return DownloadDateFormat.DATEFORMAT_D2;
				case "DATEFORMAT_D3":
					return DownloadDateFormat.DATEFORMAT_D3;
				case "DATEFORMAT_D4":
					return DownloadDateFormat.DATEFORMAT_D4;
				case "DATEFORMAT_D5":
					return DownloadDateFormat.DATEFORMAT_D5;
				case "DATEFORMAT_D6":
					return DownloadDateFormat.DATEFORMAT_D6;
				case "DATEFORMAT_D7":
					return DownloadDateFormat.DATEFORMAT_D7;
				case "DATEFORMAT_D8":
					return DownloadDateFormat.DATEFORMAT_D8;
				case "DATEFORMAT_D9":
					return DownloadDateFormat.DATEFORMAT_D9;
				case "DATEFORMAT_D10":
					return DownloadDateFormat.DATEFORMAT_D10;
				case "DATEFORMAT_D11":
					return DownloadDateFormat.DATEFORMAT_D11;
				case "DATEFORMAT_D12":
					return DownloadDateFormat.DATEFORMAT_D12;
				case "DATEFORMAT_D13":
					return DownloadDateFormat.DATEFORMAT_D13;
				case "DATEFORMAT_D14":
					return DownloadDateFormat.DATEFORMAT_D14;
				case "DATEFORMAT_D15":
					return DownloadDateFormat.DATEFORMAT_D15;
				case "DATEFORMAT_D16":
					return DownloadDateFormat.DATEFORMAT_D16;
				case "DATEFORMAT_T1":
					return DownloadDateFormat.DATEFORMAT_T1;
				case "DATEFORMAT_T2":
					return DownloadDateFormat.DATEFORMAT_T2;
				case "DATEFORMAT_T3":
					return DownloadDateFormat.DATEFORMAT_T3;
				case "DATEFORMAT_T4":
					return DownloadDateFormat.DATEFORMAT_T4;
				case "DATEFORMAT_T5":
					return DownloadDateFormat.DATEFORMAT_T5;
				case "DATEFORMAT_T6":
					return DownloadDateFormat.DATEFORMAT_T6;
				case "DATEFORMAT_T7":
					return DownloadDateFormat.DATEFORMAT_T7;
				case "DATEFORMAT_T8":
					return DownloadDateFormat.DATEFORMAT_T8;
				case "DATEFORMAT_T9":
					return DownloadDateFormat.DATEFORMAT_T9;
				case "DATEFORMAT_T10":
					return DownloadDateFormat.DATEFORMAT_T10;
				case "DATEFORMAT_T11":
					return DownloadDateFormat.DATEFORMAT_T11;
				case "DATEFORMAT_T12":
					return DownloadDateFormat.DATEFORMAT_T12;
				// "Text" is an alias that gives the same result as "DATEFORMAT_T13".
				case "Text":
				case "DATEFORMAT_T13":
					return DownloadDateFormat.DATEFORMAT_T13;
				case "DATEFORMAT_T14":
					return DownloadDateFormat.DATEFORMAT_T14;
				case "DATEFORMAT_T15":
					return DownloadDateFormat.DATEFORMAT_T15;
				case "DATEFORMAT_T16":
					return DownloadDateFormat.DATEFORMAT_T16;
				default:
					throw new System.Exception( "Not allowed string value for DownloadDateFormat: " + val );
			} //end switch
		}
		public static DownloadDateFormat getDownloadDateFormat( string val )
		{
			return getDateFormat( val );
		}

		public static DownloadDateFormat getUIDateFormat( string val )
		{
			return getDateFormat( val );
		}

		/// <summary>
		/// BothMnemonics is 3, the bitwise OR of BELROBEXMnemonic (1) and GALTAVEXMnemonic (2), so the
		/// values can be tested as a mask.
		/// </summary>
		public enum MnemonicPreference
		{
			BELROBEXMnemonic		= 1,
			GALTAVEXMnemonic			= 2,
			BothMnemonics		= 3,
		}
		public enum StartDateDownloadOptions
		{
			Unspecified,
			ActualDate,
			FirstObservation,
			TimePeriodFromEndDate,
			CurrentDate,
		}
		public enum EndDateDownloadOptions
		{
			Unspecified,
			ActualDate,
			LastObservation,
			CurrentDate,
		}
		public enum DownloadDataOrientation
		{
			Unspecified,
			Horizontal,
			Vertical,
		}
		/// <summary>
		/// DATEFORMAT_DEFAULT has no text form in getDateFormat, so it cannot be read back from
		/// stored text.
		/// </summary>
		public enum DownloadDateFormat
		{
			Unspecified,
			DATEFORMAT_D1,
			DATEFORMAT_D2,
			DATEFORMAT_D3,
			DATEFORMAT_D4,
			DATEFORMAT_D5,
			DATEFORMAT_D6,
			DATEFORMAT_D7,
			DATEFORMAT_D8,
			DATEFORMAT_D9,
			DATEFORMAT_D10,
			DATEFORMAT_D11,
			DATEFORMAT_D12,
			DATEFORMAT_D13,
			DATEFORMAT_D14,
			DATEFORMAT_D15,
			DATEFORMAT_D16,
			DATEFORMAT_T1,
			DATEFORMAT_T2,
			DATEFORMAT_T3,
			DATEFORMAT_T4,
			DATEFORMAT_T5,
			DATEFORMAT_T6,
			DATEFORMAT_T7,
			DATEFORMAT_T8,
			DATEFORMAT_T9,
			DATEFORMAT_T10,
			DATEFORMAT_T11,
			DATEFORMAT_T12,
			DATEFORMAT_T13,
			DATEFORMAT_T14,
			DATEFORMAT_T15,
			DATEFORMAT_T16,
			DATEFORMAT_DEFAULT,
		}

		/// <summary>
		/// These start at 1, so a zero value is not a defined operator.
		/// </summary>
		public enum SearchOperators
		{
			Fuzzy	= 1,
			Near	= 2,
			Soundex	= 3,
			Stem	= 4,
			Contains	= 5,
			Synonym	= 6
		}
		/// <summary>
		/// Defines the Attribute Identifiers for all the series in the system
		/// </summary>
		public enum SeriesAttributesCodes
		{
			//  Attribute Type Identifier
			FrequencyIdentifier					= 1,
			GeographicalLocation				= 2,
			StartDate							= 3,
			EndDate								= 4,
			SeriesType							= 5,
			SeriesStatus						= 6,
			Unit								= 7,
			Scale								= 8,
			ConversionIdentifier				= 9,
			GALTAVEXDistribution						= 10,
			BasePeriod							= 11,
			BondCoupon							= 12,
			Compilation							= 13,
			DataClassification					= 14,
			EconomicConcept						= 15,
			IndustryClassification				= 16,
			ISIN								= 17,
			IssueDate							= 18,
			Maturity							= 19,
			SeasonalAdjustment					= 20,
			Source								= 21,
			UnderRevison						= 22,
			GALTAVEXBank								= 23,
			GALTAVEXMnemonic							= 24,
			BELROBEXBankNames						= 25,
			BELROBEXMnemonic						= 26,
			DerivedFormula						= 27,
			DiscontinueMemo						= 28,
			LongLabel							= 29,
			Notes								= 30,
			ShortLabel							= 31,
			LastUpdateDate						= 32,
			Values								= 33,
			Functions							= 34,
			Status								= 35,
			FirstObservationDate				= 36,
			CalculateFrequency					= 37,
			GALTAVEXBankName							= 38,
			MnemonicID							= 39,
			SearchInResults						= 40,
			ExplorerLabel						= 41,
			/// <summary>
			/// Geographical Information Restriction
			/// </summary>
			GIR									= 42,
			NominalOrReal						= 43,        // Nominal or Real
			KeyIndicator						= 44,
			Type								= 45,
			Company 							= 46,
			Product								= 47,
			DataGroups							= 48,
			SICountryIsoCode					= 58,	// Company SI parameters
			SICountryName						= 59,
			SIExchange							= 60,
			SICompanyName						= 61,
			SIShareType							= 62,
			SICurrency							= 63,
			SICuntryOfIncorpIsoCode				= 64,
			SICountryOfIncorpName				= 65,
			SITicker							= 66,
			SIPreviousTicker					= 67,
			SIClassificationName				= 68,
			SICurrencyChanges					= 69,
			SISeriesConcept						= 70,
			SISource							= 71,
			HistoricalEdge						= 72,
			CalculationDate						= 73,
			Id									= 74,
			TableSets							= 75,
			PPV									= 76,
			CustomSeriesRefreshFormula			= 1002,
			CustomSeriesDerivedFormula			= 1003,
			CustomSeriesGeographicLocation		= 1004,
			CustomSeriesEconomicConcept			= 1005,
			CustomSeriesIndustry				= 1006,
			CustomSeriesSource					= 1007,
			CustomSeriesScale					= 1008,
			CustomSeriesUnit					= 1009,
			CustomSeriesSeasonalAdjustment		= 1010,
			CustomSeriesRealNominal				= 1011,
			CustomSeriesCanonicalFormula		= 1012,
			ExternalObjectMetadata				= 1200,
			ExternalObjectZALVINORTableId			= 1201,
			TableTreeNodeParentServerFolder		= 1300,
			TableTreeNodeOrder					= 1301,
			// The field names the browser side sends and decodes: the same fields under its names, and
			// the fields (100 and up) that only it names.
			units = Unit,
			scale = Scale,
			NominalReal = NominalOrReal,
			ConversionMethod = ConversionIdentifier,
			LastUpdated = LastUpdateDate,
			TimeseriesId = Id,
			ClassifyGeography = GeographicalLocation,
			ClassifyIndustry = IndustryClassification,
			Category = EconomicConcept,
			ClassifySource = Source,
			ClassifyFrequency = FrequencyIdentifier,
			TimeseriesCommonId = 100,
			SeriesCurrency = 101,
			TimeseriesNameLevel1 = 102,
			TimeseriesNameLevel2 = 103,
			TimeseriesNameLevel3 = 104,
			TimeseriesNameLevel4 = 105,
			TimeseriesNameLevel5 = 106,
			TimeseriesNameLevel6 = 107,
			TimeseriesNameLevel7 = 108,
			TimeseriesNameLevel8 = 109,
			TimeseriesNameLevel9 = 110,
			TimeseriesNameLevel10 = 111,
			TimeseriesNameLevel11 = 112,
			TimeseriesNameLevel12 = 113,
			EdgStart = 114,
			EdgEnd = 115,
			AscendStart = 116,
			AscendEnd = 117,
		}
		/// <summary>
		/// These are distinct bits, 0x1 and 0x2, but SeriesPresentationAsString only recognises
		/// each value on its own.
		/// </summary>
		public enum FavoritesSeriesPresentation
		{
			SeriesName							= 0x1,
			ShortLabel							= 0x2,
		}
		///	<summary>currently supported DI Screen names</summary>
		public enum DIScreenNames
		{
			None								=  0,
			CategorySearch						=  1,
			CountryExplorer						=  2,
			AdvancedSearch						=  3,
			SelectedSeries						=  4,
			ViewResults							=  5,
			Graph								= 10,
			TableExplorer						= 19,
			TableView							= 20,
			Favorites							= 21,
			OnlineInight						= 22,
			Securites							= 23,
			Library								= 24
		}

		public GraphProfile graphProfile
		{
			get
			{
				return m_GraphProfile;
			}
			set
			{
				m_GraphProfile = value;
			}
		}


		public string DIDesktopGraphProfile
		{
			get { return m_DIDesktopGraphProfile; }
			set { m_DIDesktopGraphProfile = value; }
		}
		/// <summary>
		/// Flag of Memory DataBase don't use when there are too much series for category search
		/// </summary>
		/// <param name="value">true to not use MemBD, otherwise false</param>
		/// <returns> true if MemBD inot used for category searches, otherwise false</returns>
		public bool BlockMemDbForCategorySearch
		{
			get
			{
				return m_BlockMemDbForCategorySearch;
			}
			set
			{
				m_BlockMemDbForCategorySearch = value;
			}
		}

		/// <summary>
		/// Flag of PPV block message
		/// </summary>
		/// <param name="value">true to not block, otherwise false</param>
		/// <returns> true if PPVMsg is block, otherwise false</returns>
		public bool BlockPPVMsg
		{
			get
			{
				return m_BlockPPVMsg;
			}
			set
			{
				m_BlockPPVMsg = value;
			}
		}
		/// <summary>
		/// Flag of Memory DataBase don't use when there are too much series for advanced search
		/// </summary>
		/// <param name="value">true to not use MemBD, otherwise false</param>
		/// <returns> true if MemBD inot used for advanced searches, otherwise false</returns>
		public bool BlockMemDbForAdvancedSearch
		{
			get
			{
				return m_BlockMemDbForAdvancedSearch;
			}
			set
			{
				m_BlockMemDbForAdvancedSearch = value;
			}
		}
		/// <summary>
		/// Flag of Memory DataBase don't use when there are too much series for keywords search
		/// </summary>
		/// <param name="value">true to not use MemBD, otherwise false</param>
		/// <returns> true if MemBD inot used for keywords search, otherwise false</returns>
		public bool BlockMemDbForKeywords
		{
			get
			{
				return m_BlockMemDbForKeywords;
			}
			set
			{
				m_BlockMemDbForKeywords = value;
			}
		}
		/// <summary>
		/// Flag of Memory DataBase don't use when there are too much series for update date change
		/// </summary>
		/// <param name="value">true to not use MemBD, otherwise false</param>
		/// <returns> true if MemBD inot used for update date change, otherwise false</returns>
		public bool BlockMemDbForUpdateDates
		{
			get
			{
				return m_BlockMemDbForUpdateDates;
			}
			set
			{
				m_BlockMemDbForUpdateDates = value;
			}
		}

		/// <summary>
		/// Flag to use the explorer label
		/// </summary>
		public bool UseExplorerLabel
		{
			get
			{
				return m_UseExplorerLabel;
			}
			set
			{
				m_UseExplorerLabel = value;
			}
		}

		/// <summary>
		/// Initial screen (0 means no specific initial screen
		/// </summary>
		public long InitialScreen
		{
			get
			{
				return m_InitialScreen;
			}
			set
			{
				m_InitialScreen = value;
			}
		}

		/// <summary>Getter and setter for <c>DIInitialScreen.</c></summary>
		public DIScreenNames DIInitialScreen
		{
			get
			{
				// The screen is stored as a long, so values written through InitialScreen and
				// DIInitialScreen share one field; the default 0 reads back as None.
				return ( DIScreenNames ) ( int ) m_InitialScreen;
			}
			set
			{
				m_InitialScreen = ( int ) value;
			}
		}

		/// <summary>
		/// Initial datagroup
		/// </summary>
		public int InitialDatagroup
		{
			get
			{
				return m_InitialDatagroup;
			}
			set
			{
				m_InitialDatagroup = value;
			}
		}

		/// <summary>
		/// Flag to draw the dialog to auto-preview or to disable the auto-preview (Enable all graphs)
		/// </summary>
		public bool GraphPreview
		{
			get
			{
				return m_GraphPreview;
			}
			set
			{
				m_GraphPreview = value;
			}
		}

		/// <summary>
		/// Flag to draw the dialog new tab be created or to disable the auto-preview (Enable all graphs)
		/// </summary>
		public bool NewSheet
		{
			get
			{
				return m_NewSheet;
			}
			set
			{
				m_NewSheet = value;
			}
		}

		/// <summary>
		/// Flag to force series to be reverse upon downloading
		/// </summary>
		public bool ReverseDownload
		{
			get
			{
				return m_ReverseDownload;
			}
			set
			{
				m_ReverseDownload = value;
			}
		}

		/// <summary>
		/// Flag to replace NA by blanks
		/// </summary>
		public bool ReplaceNA
		{
			get
			{
				return m_ReplaceNA;
			}
			set
			{
				m_ReplaceNA = value;
			}
		}

		/// <summary>
		/// Flag to download series individually
		/// </summary>
		public bool DownloadIndividualSeries
		{
			get
			{
				return m_DownloadIndividualSeries;
			}
			set
			{
				m_DownloadIndividualSeries = value;
			}
		}

		/// <summary>
		/// List of last historical attributes used
		/// </summary>
		public System.Collections.ArrayList HistoricalAttributes
		{
			get
			{
				return m_HistoricalAttributes;
			}
			set
			{
				m_HistoricalAttributes = value;
			}
		}

		/// <summary>
		/// List of last forecast attributes used
		/// </summary>
		public System.Collections.ArrayList ForecastAttributes
		{
			get
			{
				return m_ForecastAttributes;
			}
			set
			{
				m_ForecastAttributes = value;
			}
		}

		/// <summary>
		/// Optionally included attributes in the datagroup
		/// </summary>
		public System.Collections.ArrayList DatagroupAttributes
		{
			get
			{
				return m_DatagroupAttributes;
			}
			set
			{
				m_DatagroupAttributes = value;
			}
		}


		/// <summary>
		/// Flag to indicate if end of period dates should be reported
		/// </summary>
		public bool ReportEndOfPeriodDates
		{
			get
			{
				return m_ReportEndOfPeriodDates;
			}
			set
			{
				m_ReportEndOfPeriodDates = value;
			}
		}

		public int tolerate
		{
			get { return m_tolerate; }
			set { m_tolerate = value; }
		}


		/// <summary>
		/// index of the Datagroup in the optional datagroup attribute list or -1 if not found
		/// </summary>
		public int indexOf( int dgid )
		{
			// Returns the position of the first entry whose id equals dgid, or -1 when the list is
			// null, empty or has no match.
			int ix = -1;
			if ( DatagroupAttributes != null )
			{
				int max = DatagroupAttributes.Count;
				if ( max > 0 )
				{
					for ( int i = 0; i < max; i++ )
					{
						// Each element must be a DatagroupAttributeArray; any other object makes
						// this cast throw.
						DatagroupAttributeArray dga = ( DatagroupAttributeArray ) DatagroupAttributes[ i ];
						if ( dgid == dga.id )
						{
							ix = i;
							break;
						}
					}
				}
			}
			return ix;
		}

		public System.Collections.ArrayList DIScreens
		{
			get
			{
				return m_DIScreens;
			}
			set
			{
				m_DIScreens = value;
			}
		}

		/// <summary>Getter and setter for <c>XmlProfile</c>.</summary>
		public string XmlProfile
		{
			get
			{
				return m_XmlProfile;
			}
			set
			{
				m_XmlProfile = value;
			}
		}

		/// <summary>
		/// determine the effective start date from the user profile configuration
		/// </summary>
		public Timeseries.Utility.TimeseriesDate GetStartDate()
		{
			// Null means no fixed start bound, for FirstObservation, Unspecified and any unknown
			// option alike.
			Timeseries.Utility.TimeseriesDate retVal = null;
			switch ( downldStartDate )
			{
				case StartDateDownloadOptions.ActualDate:
					retVal = new Timeseries.Utility.CalendarDate( downldStartDateActualDate );
					break;
				case StartDateDownloadOptions.CurrentDate:
				{
					// Without time units the periods are an offset used for a CalendarCurrentDate;
					// with units they build a span that TodaySpan applies from today.
					if ( downldStartDateUnits == Timeseries.Utility.DateSpan.TimeUnits.Unspecified )
					{
						retVal = new Timeseries.Utility.CalendarCurrentDate( downldStartDatePeriods );
					}
					else
					{
						Timeseries.Utility.DateSpan ds = new Timeseries.Utility.DateSpan( downldStartDateUnits, downldStartDatePeriods );
						retVal = new Timeseries.Utility.TodaySpan( ds );
					}
				}
					break;
				case StartDateDownloadOptions.FirstObservation:
					retVal = null;
					break;
				case StartDateDownloadOptions.TimePeriodFromEndDate:
				{
					// Without time units the value is a plain count of periods; with units it is a
					// DateSpan of that many units. SetStartDate reads these same two forms back.
					if ( downldStartDateUnits == Timeseries.Utility.DateSpan.TimeUnits.Unspecified )
					{
						retVal = new Timeseries.Utility.NumberOfPeriodsDate( downldStartDatePeriods );
					}
					else
					{
						retVal = new Timeseries.Utility.DateSpan( downldStartDateUnits, downldStartDatePeriods );
					}
				}
					break;
				case StartDateDownloadOptions.Unspecified:
					retVal = null;
					break;
				default:
					retVal = null;
					break;
			}
			return retVal;
		}

		/// <summary>
		/// determine the effective end date from the user profile configuration
		/// </summary>
		public Timeseries.Utility.TimeseriesDate GetEndDate()
		{
			// Null means no fixed end bound. SetEndDate maps a null date to LastObservation, which
			// comes back here as null, so a round trip keeps it unchanged.
			Timeseries.Utility.TimeseriesDate retVal = null;

			switch ( downldEndDate )
			{
				case EndDateDownloadOptions.ActualDate:
					retVal = new Timeseries.Utility.CalendarDate( downldEndDateActualDate );
					break;
				case EndDateDownloadOptions.CurrentDate:
				{
					// Same split as for the start date: no units means an offset for a
					// CalendarCurrentDate, while units mean a span applied from today.
					if ( downldEndDateUnits == Timeseries.Utility.DateSpan.TimeUnits.Unspecified )
					{
						retVal = new Timeseries.Utility.CalendarCurrentDate( downldEndDatePeriods );
					}
					else
					{
						Timeseries.Utility.DateSpan ds = new Timeseries.Utility.DateSpan( downldEndDateUnits, downldEndDatePeriods );
						retVal = new Timeseries.Utility.TodaySpan( ds );
					}
				}
					break;
				case EndDateDownloadOptions.LastObservation:
					retVal = null;
					break;
				case EndDateDownloadOptions.Unspecified:
					retVal = null;
					break;
				default:
					retVal = null;
					break;
			}
			return retVal;
		}
		/// <summary>
		/// Set the effective start date of the user downdload configuration
		/// Note that all relevant properties are reset and only the one required for the date specified are used
		/// </summary>
		public void SetStartDate( Timeseries.Utility.TimeseriesDate date )
		{
			// All four fields are cleared first, so settings left over from the previous kind of
			// date cannot mix with the new one. A date of a type not listed below leaves the
			// option Unspecified, and GetStartDate then returns null.
			downldStartDate = StartDateDownloadOptions.Unspecified;
			downldStartDateActualDate = System.DateTime.MinValue;
			downldStartDatePeriods = 0;
			downldStartDateUnits = Timeseries.Utility.DateSpan.TimeUnits.Unspecified;
			if ( date != null )
			{
				// Because an "is" test also matches subclasses, any more specific date type must
				// stay ahead of the more general type it derives from in this chain.
				if ( date is Timeseries.Utility.CalendarCurrentDate )
				{
					downldStartDate = StartDateDownloadOptions.CurrentDate;
					downldStartDateUnits = Timeseries.Utility.DateSpan.TimeUnits.Unspecified;
					downldStartDatePeriods = ( ( Timeseries.Utility.CalendarCurrentDate ) date ).offset;
				}
				else if ( date is Timeseries.Utility.TodaySpan )
				{
					downldStartDate = StartDateDownloadOptions.CurrentDate;
					downldStartDateUnits = ( ( Timeseries.Utility.TodaySpan ) date ).datespan.Units;
					downldStartDatePeriods = ( ( Timeseries.Utility.TodaySpan ) date ).datespan.Number;
				}
				else if ( date is Timeseries.Utility.CalendarDate )
				{
					downldStartDate = StartDateDownloadOptions.ActualDate;
					downldStartDateActualDate = ( ( Timeseries.Utility.CalendarDate ) date ).toDateTime();
				}
				else if ( date is Timeseries.Utility.NumberOfPeriodsDate )
				{
					downldStartDate = StartDateDownloadOptions.TimePeriodFromEndDate;
					downldStartDateUnits = Timeseries.Utility.DateSpan.TimeUnits.Unspecified;
					downldStartDatePeriods = ( ( Timeseries.Utility.NumberOfPeriodsDate ) date ).numberOfPeriods;
				}
				else if ( date is Timeseries.Utility.DateSpan )
				{
					downldStartDate = StartDateDownloadOptions.TimePeriodFromEndDate;
					downldStartDateUnits = ( ( Timeseries.Utility.DateSpan ) date ).Units;
					downldStartDatePeriods = ( ( Timeseries.Utility.DateSpan ) date ).Number;
				}
			}
			else
			{
				// A null start date is stored as FirstObservation, and GetStartDate turns that
				// back into null.
				downldStartDate = StartDateDownloadOptions.FirstObservation;
			}
		}

		/// <summary>
		/// Set the effective end date of the user downdload configuration
		/// Note that all relevant properties are reset and only the one required for the date specified are used
		/// </summary>
		public void SetEndDate( Timeseries.Utility.TimeseriesDate date )
		{
			// All four fields are cleared first, as for the start date. Only the current-date,
			// span-from-today and calendar-date forms are kept; any other type leaves the option
			// Unspecified.
			downldEndDate = EndDateDownloadOptions.Unspecified;
			downldEndDateActualDate = System.DateTime.MinValue;
			downldEndDatePeriods = 0;
			downldEndDateUnits = Timeseries.Utility.DateSpan.TimeUnits.Unspecified;
			if ( date != null )
			{
				if ( date is Timeseries.Utility.CalendarCurrentDate )
				{
					downldEndDate = EndDateDownloadOptions.CurrentDate;
					downldEndDateUnits = Timeseries.Utility.DateSpan.TimeUnits.Unspecified;
					downldEndDatePeriods = ( ( Timeseries.Utility.CalendarCurrentDate ) date ).offset;
				}
				else if ( date is Timeseries.Utility.TodaySpan )
				{
					downldEndDate = EndDateDownloadOptions.CurrentDate;
					downldEndDateUnits = ( ( Timeseries.Utility.TodaySpan ) date ).datespan.Units;
					downldEndDatePeriods = ( ( Timeseries.Utility.TodaySpan ) date ).datespan.Number;
				}
				else if ( date is Timeseries.Utility.CalendarDate )
				{
					downldEndDate = EndDateDownloadOptions.ActualDate;
					downldEndDateActualDate = ( ( Timeseries.Utility.CalendarDate ) date ).toDateTime();
				}
			}
			else
			{
				// A null end date is stored as LastObservation, and GetEndDate turns that back
				// into null.
				downldEndDate = EndDateDownloadOptions.LastObservation;
			}
		}

	}
}
