using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using LANBEFEN.Persistence.Navigation;
using ZALVINOR.PressReleaseTables;

namespace LANBEFEN.Application
{
    /// <summary>
    /// XmlInclude lets XmlSerializer handle the bank subclasses when they are stored in bankList.
    /// </summary>
    [Serializable()][System.Xml.Serialization.XmlInclude(typeof(GALTAVEXBank))][System.Xml.Serialization.XmlInclude(typeof(BELROBEXBank))]
    /// <summary>
	/// Application level functionality and definition methods.
	/// </summary>
	public class User
	{	
		#region local definitions
		private string  m_name;
		private string  m_password;
		private UInt64  m_uId;
		private bool    m_authenticated = false;
		private string  m_authenticationFailureReason = null;
        private BankList m_bankList;
        public LANBEFEN.BaseClasses.DIClient.CachedObjectInfoCollection cachedObjectInfoCollection;
		private string	m_clientId;

        /// <summary>
        /// Both is 1 and 2 combined, so it can be tested as flags.
        /// </summary>
        public enum SubscriptionType { GALTAVEX = 1, BELROBEX = 2, Both = 3 };

        private SubscriptionType m_subscriptionType = SubscriptionType.Both;

        private UserProfile m_profile = null;
		private string	m_billingCode = null;
		private int		m_timeout = -1;
		private TimeSpan m_DbAccessSpan;
		private TimeSpan m_DbSpan;
		private Trace	 m_trace;
		private ArrayList m_billToIds;
		private bool m_developer;
		private int	m_clientVersion;
		/// <summary>
		/// Elements must be Country objects; StripCountries casts every item.
		/// </summary>
		private ArrayList m_countries;		// ArrayList of Country objects; do not want to create an AppDBAssist function!
		private bool m_hasForecastData;
		private bool m_hasHistoricalData = true;
		private CountryMetadata m_cm;
		private ArrayList m_messages;
		private ArrayList m_Tablesets;
        private ArrayList m_LimitedTablesets;

        private Application m_application;

        private bool m_SIUser;      // Earlier there was a ModelUser concept.  So what you you may ask if SIUser = true
        private bool m_DI30;
        // This is true for new eGALTAVEX clients, false for older versions associated with the UOM SI as a result. 
        private bool m_CAUser;
        private bool m_RAUser;

        // this member lives only while this user session active, never serialized, is set by external code and controls
        // rights for data streaming services
        private bool m_DIWAdmin = false; 
     #endregion

		private void defaultInitialization() {
			m_name							= null;
			m_password						= null;
			m_uId							= 0;
			m_authenticated					= false;
			m_authenticationFailureReason	= null;
			m_bankList						= new BankList();
			m_subscriptionType				= SubscriptionType.Both;
			m_profile						= null;
			m_timeout						= -1;
			// trace must exist before QueryId is assigned below, because QueryId writes through
			// trace.
			m_trace							= new Trace();
			m_billToIds						= new ArrayList(3);
			m_developer						= false;
			m_clientVersion					= 0;
			m_countries						= new ArrayList();
			m_hasForecastData				= false;
			m_hasHistoricalData				= true;
			m_cm							= new CountryMetadata();
			m_messages						= null;
			m_clientId						= null;
			m_Tablesets						= new ArrayList();
            m_LimitedTablesets = new ArrayList();
            m_application = new Application(Application.Applications.Unknown);
            m_SIUser = false;
            m_DI30 = false;
            m_CAUser = false;
            m_RAUser = false;
            m_DIWAdmin = false;

            // An empty value is stored as "N/A", so a new User reports "N/A" rather than null.
            this.QueryId = "";
		}

		/// <summary>
		/// Constructor
		/// </summary>
		public User() {
			defaultInitialization();
		}

		#region attribute methods
		/// <summary>
		/// Method: userId
		/// </summary>
		public UInt64 userId
		{
			set {
				m_uId = value;
			}

			get {
				return m_uId;
			}
		}

		/// <summary>
		/// Method: clientId
		/// </summary>
		public string clientId
		{
			set {
				m_clientId = value;
			}

			get {
				return m_clientId;
			}
		}

		/// <summary>
		/// Method: name
		/// </summary>
		public string name
		{
			set {
				m_name = value;
			}

			get {
				return m_name;
			}
		}

        /// <summary>
        /// This ephemeral value is updated at the start of each query done on behalf of a user.  And null if its not a proper DIW client. See
        ///  class: DataServiceConnection for usage example.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public string QueryId
        {
            // Throws if trace has been set to null. The value lives in the Trace object, so
            // replacing trace also replaces QueryId.
            get { return this.trace.QueryId; }
            set { 
                    // null and empty are both stored as "N/A", so the getter never returns an
                    // empty string while trace stays the same object.
                    if (!string.IsNullOrEmpty(value))
                        this.trace.QueryId = value;
                    else
                        this.trace.QueryId = "N/A";
                }
        }

        /// <summary>
		/// Method: password
		/// </summary>
		[System.Xml.Serialization.XmlIgnore]
		public string password
		{
			set {
				m_password = value;
			}

			get {
				return m_password;
			}
		}

		/// <summary>
		/// Method: authenticated
		/// </summary>
		public bool authenticated
		{
			set {
				m_authenticated = value;
			}

			get {
				return m_authenticated;
			}
		}
		
		
		/// <summary>
		/// Method: authenticationFailureReason
		/// </summary>
		public string authenticationFailureReason
		{
			set {
				m_authenticationFailureReason = value;
			}

			get {
				return m_authenticationFailureReason;
			}
		}

		/// <summary>
		/// Method: bankList
		/// </summary>
		public BankList bankList
		{
			set {
				m_bankList = value;
			}

			get {
				return m_bankList;
			}
		}

        /// <summary>
        /// Method: subscriptionType
        /// </summary>
        public SubscriptionType subscriptionType {
            set
            {
                m_subscriptionType = value;
            }

            get
            {
                return m_subscriptionType;
            }
        }
        
        /// <summary>
		/// Method: profile
		/// </summary>
		public UserProfile profile
		{
			set {
				m_profile = value;
			}

			get {
				return m_profile;
			}
		}
	
		/// <summary>
		/// Method: billingCode
		/// </summary>
		public string billingCode
		{
			set {
				m_billingCode = value;
			}

			get {
				return m_billingCode;
			}
		}
		
		/// <summary>
		/// Method: timeout
		/// </summary>
		public int timeout
		{
			set {
				m_timeout = value;
			}

			get {
				return m_timeout;
			}
		}

		/// <summary>
		/// DbTimeSpan - Method: Db resource costs
		/// </summary>
		public TimeSpan DbTimeSpan
		{
			set {
				m_DbSpan = value;
			}

			get {
				return m_DbSpan;
			}
		}

		/// <summary>
		/// DBAccessTimeSpan - Method: Db Access costs
		/// </summary>
		public TimeSpan DBAccessTimeSpan
		{
			set {
				m_DbAccessSpan = value;
			}

			get {
				return m_DbAccessSpan;
			}
		}

		/// <summary>
		/// Method trace: for profiling
		/// </summary>
		public Trace trace
		{
			get { return m_trace; }
			set { m_trace = value; }
		}

        public Application application
        {
            get { return m_application; }
            set { m_application = value; }
        }

        public bool SIUser
        {
            get { return m_SIUser; }
            set { m_SIUser = value; }
        }

        public bool DI30
        {
            get { return m_DI30; }
            set { m_DI30 = value; }
        }

        public bool CAUser
        {
            get { return m_CAUser; }
            set { m_CAUser = value; }
        }

        public bool RAUser
        {
            get { return m_RAUser; }
            set { m_RAUser = value; }
        }

        public bool DIWAdmin
        {
            get { return m_DIWAdmin; }
            set { m_DIWAdmin = value; }
        }
        #endregion


		#region convienence functions
		/// <summary>
		/// Method: Strip - remove data not necessary to client from this object to reduce size of transmitted messages
		/// </summary>
		bool __stripped = false;
		/// <summary>
		/// Runs once per instance. Later calls do nothing, even after bankList has been replaced.
		/// </summary>
		public void Strip()
		{
			if (__stripped)
				return;

			// Items must be Bank objects; the loop casts each one.
			foreach(Bank b in bankList) {
				b.description        = null;
				b.shortdescription   = null;
			}

			__stripped = true;
		}

		
		/// <summary>
		/// Method: isValid - confirm minimally that this is a usable object
		/// </summary>
		/// <returns></returns>
		public bool isValid() {
			bool valid = true;
			
			// userId 0 is taken as unset, so a user with id 0 never passes.
			if ( name == null || userId == 0 ) {
				valid = false;
			}

			return valid;
		}
		#endregion
		
		#region BillToIds methods
		/// <summary>
		/// Method: billingToIds
		/// </summary>
		public ArrayList billToIds
		{
			// There is no setter, so XmlSerializer fills the existing list, which the constructor
			// creates with capacity 3.
			get { return m_billToIds; }
		}
		#endregion
		
		#region DeveloperFlag
		/// <summary>
		/// Method: developerFlag
		/// </summary>
		public bool developer
		{
			set {
				m_developer = value;
			}

			get {
				return m_developer;
			}
		}
		#endregion

		#region ClientVersion
		/// <summary>
		/// Method: ClientVersion
		/// </summary>
		public int clientVersion
		{
			set {
				m_clientVersion = value;
			}

			get {
				return m_clientVersion;
			}
		}
        #endregion


		#region Countries
		/// <summary>
		/// Method: countries
		/// </summary>
		public ArrayList countries
		{
			get	{ return m_countries; }
			set	{ m_countries = value; }
		}
		
		/// <summary>
		/// Method: StripCountries
		/// </summary>
		bool __cstripped = false;
		/// <summary>
		/// Also runs once per instance. It throws if countries has been set to null.
		/// </summary>
		public void StripCountries()
		{
			if (__cstripped)
				return;
			
			foreach( Country c in countries ) {
				c.url = null;
			}

			__cstripped = true;
		}

		#endregion
		
		#region ForecastData
		/// <summary>
		/// Method: hasForecastdata
		/// </summary>
		public bool hasForecastData
		{
			set {
				m_hasForecastData = value;
			}

			get {
				return m_hasForecastData;
			}
		}
		
		/// <summary>
		/// Method: HasHistoricalData
		/// </summary>
		public bool hasHistoricalData
		{
			set {
				m_hasHistoricalData = value;
			}

			get {
				return m_hasHistoricalData;
			}
		}
		#endregion

		#region CountryMetadata locations
		/// <summary>
		/// CountryMetadata: set/access country metadata (content, source and integration)
		/// </summary>
		public CountryMetadata countryMetadata 
		{
			set { m_cm = value; }
			get { return m_cm; }
		}
		#endregion

		#region Tablesets

		/// <summary>
		/// Method: tablesets.  Unrestricted access; includes what ever TableSet objects a user has subscribed to.
		/// </summary>
        [System.Xml.Serialization.XmlIgnore] 
		public ArrayList tablesets {
			get { return m_Tablesets;	}
			set { m_Tablesets = value;	}
		}

		/// <summary>
		/// Method: tablesetsVisible.  Accesses objects having whom's Ghosted property == false
		/// </summary>
        [System.Xml.Serialization.XmlIgnore] 
		public ArrayList tablesetsVisible {
			get {
                ArrayList al = null;
				// Each entry is a two-item ArrayList: [0] the project id string, [1] the ghosted
				// flag as a bool.
				if (m_Tablesets!=null && m_Tablesets.Count > 0) {
					al = new ArrayList();
					bool bGhosted;
					foreach (ArrayList arr in m_Tablesets) {
						bGhosted = (bool)arr[1];
						if (!bGhosted) {
							al.Add(arr);
						}
					}
				}
				// Returns null, not an empty list, when there are no tablesets. It also returns an
				// empty list when every entry is ghosted.
				return al;
			}
		}

        /// <summary>
        /// Method: tablesets.  Unrestricted access; includes what ever TableSet objects a user has subscribed to.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public List<SubscribedProject> SubscribedTablesets
        {
            get
            {
                // Builds a new list on every read, so adding to it does not change m_Tablesets.
                List<SubscribedProject> lsp = null;
                if (m_Tablesets != null && m_Tablesets.Count > 0)
                {
                    lsp = new List<SubscribedProject>();
                    foreach (ArrayList arr in m_Tablesets)
                    {
                        SubscribedProject sp = new SubscribedProject();
                        sp.ProjectId = (string)arr[0];
                        sp.Ghosted = (bool)arr[1];
                        lsp.Add(sp);
                    }
                }
                return lsp;
            }
        }

        /// <summary>
        /// Method: tablesetsVisible.  Accesses objects having whom's Ghosted property == false
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public List<SubscribedProject> SubscribedTablesetsVisible
        {
            get
            {
                List<SubscribedProject> lsp = null;

                // The getter is called twice, building the list twice; both results come from the
                // same m_Tablesets.
                if (SubscribedTablesets != null)
                {
                    lsp = new List<SubscribedProject>();
                    foreach (SubscribedProject p in SubscribedTablesets)
                    {
                        if (!p.Ghosted)
                        {
                            lsp.Add(p);
                        }
                    }
                }
                return lsp;
            }
        }

        /// <summary>
        /// Method: tablesets4serialization.  Converts ArrayList for serialization into array of 1!! dimension containing TablesetPair elements
        /// </summary>
        public TablesetPair[] tablesets4serialization
        {
            get
            {
                TablesetPair[] ary = null;
                if (m_Tablesets != null)
                {
                    ary = new TablesetPair[m_Tablesets.Count];
                    int i = 0;
                    foreach (ArrayList arr in m_Tablesets)
                    {
                        TablesetPair tp = new TablesetPair();
                        tp.name = (string)arr[0];
                        tp.ghosted = (bool)arr[1];
                        ary[i] = tp;
                        i++;
                    }
                }
                return ary;
            }
            set
            {
                if (value != null)
                {
                    ArrayList al;
                    foreach (TablesetPair tp in value)
                    {
                        al = new ArrayList(2);
                        al.Insert(0, tp.name);
                        al.Insert(1, tp.ghosted);
                        // Appends to the existing list and does not replace it. Setting it twice
                        // doubles the entries, and it throws if m_Tablesets is null.
                        m_Tablesets.Add(al);
                    }
                }
            }
        }

        /// <summary>
        /// Method: tablesets.  Unrestricted access; includes what ever TableSet objects a user has subscribed to with constrained data access.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public ArrayList ppv_tablesets
        {
            get { return m_LimitedTablesets; }
            set { m_LimitedTablesets = value; }
        }

        /// <summary>
        /// Method: _xml_ppvtablesets.  Converts ArrayList for serialization into array of 1 dimension containing TablesetPair elements
        /// </summary>
        public TablesetPair[] _xml_ppvtablesets
        {
            get
            {
                TablesetPair[] ary = null;
                if (m_LimitedTablesets != null)
                {
                    ary = new TablesetPair[m_LimitedTablesets.Count];
                    int i = 0;
                    foreach (ArrayList arr in m_LimitedTablesets)
                    {
                        TablesetPair tp = new TablesetPair();
                        tp.name = (string)arr[0];
                        tp.ghosted = (bool)arr[1];
                        ary[i] = tp;
                        i++;
                    }
                }
                return ary;
            }
            set
            {
                if (value != null)
                {
                    ArrayList al;
                    foreach (TablesetPair tp in value)
                    {
                        al = new ArrayList(2);
                        al.Insert(0, tp.name);
                        al.Insert(1, tp.ghosted);
                        // Appends like tablesets4serialization, with the same rules on repeated
                        // sets and null.
                        m_LimitedTablesets.Add(al);
                    }
                }
            }
        }


        public class TablesetPair
		{
			public string name;
			public bool ghosted;
		}

		#endregion

		#region messages
		/// <summary>
		/// Method: messages
		/// </summary>
		public ArrayList messages {
			get { return m_messages; }
			set { m_messages = value; }
		}

		/// <summary>
		/// Method: addMessage
		/// </summary>
		/// <param name="s"></param>
		public void addMessage(string s) {
			// messages is created on first use, so it is null until something is added.
			if (messages == null)
				messages = new ArrayList();

			messages.Add(s);
		}

		/// <summary>
		/// Method: clearMessages
		/// </summary>
		public void clearMessages() {
			if ( messages != null && messages.Count > 0 )
				messages.Clear();
		}

		/// <summary>
		/// Method: getMessages
		/// </summary>
		/// <returns></returns>
		public ArrayList getMessages() 
		{
			ArrayList retval = null;
			
			if (messages != null) {
				// A copy of the list, so the caller can change it without touching messages. Items
				// must be strings.
				retval = new ArrayList(messages.Count);
				foreach(string s in messages)
				  retval.Add(s);
			}

			return retval;
		}

		/// <summary>
		/// Method: getTrace
		/// </summary>
		/// <returns></returns>
		public string getTrace()
		{
			string retval = null;
			
			if (trace != null) {
				// Returns null when the trace is empty, the same as when trace itself is null.
				retval = trace.toXMLString();
			}

			return retval;
		}
		
		/// <summary>
		/// Method: clearTrace
		/// </summary>
		public void clearTrace() {
			if ( trace != null )
				trace.clear();
		}

		/// <summary>
		/// Method: addTrace
		/// </summary>
		/// <param name="msg"></param>
		public void addTrace(string msg)
		{
			if (trace != null)
				trace.add(msg);
		}
		#endregion

        /// <summary>
        /// Method: FirstName - BackOffice sync
        /// </summary>
        /// <returns></returns>
        public string FirstName
        {
            get;
            set;
        }

        /// <summary>
        /// Method: LastName - BackOffice sync
        /// </summary>
        /// <returns></returns>
        public string LastName
        {
            get;
            set;
        }

        /// <summary>
        /// Method: UserId - BackOffice sync
        /// </summary>
        /// <returns></returns>
        public string UserId
        {
            get;
            set;
        }

        /// <summary>
        /// Method: Company - BackOffice sync
        /// </summary>
        public string Company
        {
            get;
            set;
        }

        /// <summary>
        /// Method: CompanyId - BackOffice sync
        /// </summary>
        public string CompanyId
        {
            get;
            set;
        }

        /// <summary>
        /// Method: The list of master user names associated with this user.  Used for BlackOps synchronizations.
        /// </summary>
        public List<string> Masters {
           // Null until set; the constructor does not create it.
           get; set;
        }

	}
}
