namespace DI.Classes
{
	using System;
	using System.Diagnostics;
	using System.Xml.Serialization;
	
	using System.Security.Cryptography;

	/// <remarks/>
	[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.832")]
	[System.SerializableAttribute()]
	[System.Diagnostics.DebuggerStepThroughAttribute()]
	[System.ComponentModel.DesignerCategoryAttribute("code")]
	public class SessionKeyClass
	{
		
		/// <remarks/>
		public byte[] key;
		
		/// <remarks/>
		public byte[] iv;

		public SessionKeyClass() {}
		public SessionKeyClass(byte[] key, byte[] iv) 
		{
			this.key = key;
			this.iv = iv;
		}

	}
	
	/// <remarks/>
	[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.832")]
	[System.SerializableAttribute()]
	[System.Diagnostics.DebuggerStepThroughAttribute()]
	[System.ComponentModel.DesignerCategoryAttribute("code")]
	public class Null
	{
		/// <remarks/>
		public Null() { 
		}
	}

	/// <remarks/>
	[System.Diagnostics.DebuggerStepThroughAttribute()]
	[System.ComponentModel.DesignerCategoryAttribute("code")]
    public abstract class WorkspaceInterface : System.MarshalByRefObject, IServerDictionaryAccess
    {
        [SerializationAttribute(EnumSerializationType.Binary)]
        public abstract RSAParameters GetPublicKey();

        [EncryptionAttribute(EnumEncryptionType.PublicKey)]
        public abstract LANBEFEN.Application.User Login(string username,
                                                    string password,
                                                    string billingCode,
                                                    int clientVersion,
                                                    string appName,
                                                    SessionKey sessionKey);

        [EncryptionAttribute(EnumEncryptionType.PublicKey)]
        public abstract LANBEFEN.Application.User Login2(LANBEFEN.Application.LoginParameters login);



        [EncryptionAttribute(EnumEncryptionType.PublicKey)]
        public abstract LANBEFEN.BaseClasses.DIDesktopGlobalsData GetSystemSettings();

        [EncryptionAttribute(EnumEncryptionType.PublicKey)]
        public abstract void Logout();

        public abstract LANBEFEN.Persistence.Navigation.DataGroups GetDataGroups();

        public abstract LANBEFEN.Timeseries.AttributeDictionary GetAttributeDictionary();

        public abstract LANBEFEN.Application.Dictionaries GetDictionaries();

        public abstract LANBEFEN.Persistence.Navigation.Navigation GetClassifications();

        public abstract LANBEFEN.Persistence.Navigation.Navigation GetClassificationsInfo(LANBEFEN.Persistence.Navigation.Navigation navigation);

        public abstract string[] GetVisibleNodes(LANBEFEN.Persistence.Navigation.Navigation nav, ulong target);

        public abstract LANBEFEN.Persistence.Navigation.VisibleNodes GetVisibleNodesWithState(LANBEFEN.Persistence.Navigation.Navigation nav, ulong target);

        public abstract LANBEFEN.Persistence.Search.SearchResult ExecuteSearch(LANBEFEN.BaseClasses.Searching.Search search);

        [SerializationAttribute(EnumSerializationType.Binary)]
        [CompressionAttribute(EnumCompressionType.Zip)]
        public abstract LANBEFEN.Timeseries.TimeseriesCollection LoadTimeseries(LANBEFEN.Timeseries.TimeseriesCollection tsc,
            LANBEFEN.Timeseries.TimeseriesOptions tso);

        [CompressionAttribute(EnumCompressionType.Zip)]
        [SerializationAttribute(EnumSerializationType.Binary)]
        public abstract LANBEFEN.Timeseries.TimeseriesResponse LoadTimeseriesMulti(LANBEFEN.Timeseries.TimeseriesRequest request);


        [SerializationAttribute(EnumSerializationType.Binary)]
        [CompressionAttribute(EnumCompressionType.Zip)]
        public abstract LANBEFEN.Timeseries.Timeseries GetDataPreview(string mnemonic);

        [SerializationAttribute(EnumSerializationType.Binary)]
        [CompressionAttribute(EnumCompressionType.Zip)]
        public abstract LANBEFEN.Timeseries.TimeseriesCollection GetDataPreviews(string mnemonics);

        public abstract LANBEFEN.Persistence.Navigation.CountryExplorer UpdateCountryExplorer(LANBEFEN.Persistence.Navigation.CountryExplorer explorer,
            LANBEFEN.Timeseries.TimeseriesOptions tso, string nodeId, bool leafNode);

        public abstract LANBEFEN.Persistence.Search.SearchResult SearchConceptTree(LANBEFEN.Persistence.Navigation.CountryExplorer explorer,
            LANBEFEN.Timeseries.TimeseriesOptions tso, string keyword);

        public abstract LANBEFEN.Application.TablesExplorerResponse ExecuteTablesExplorerRequest(LANBEFEN.Application.TablesExplorerRequest request);

        public abstract LANBEFEN.Application.FavoritesResponse ExecuteFavoritesRequest(LANBEFEN.Application.FavoritesRequest request);

        public abstract LANBEFEN.Application.UserProfile GetProfile();
        public abstract void SetProfile(LANBEFEN.Application.UserProfile profile);

        public abstract LANBEFEN.Application.UserProfile ResetProfile();

        public abstract LANBEFEN.Application.UserProfile ResetGraphProfile();

        public abstract LANBEFEN.Persistence.Search.SearchResult ExecuteSearchWithinResults(LANBEFEN.BaseClasses.Searching.SearchWithinResults request);

        public abstract LANBEFEN.Persistence.Navigation.GetCountriesResponse GetCountries();

        public abstract LANBEFEN.Timeseries.TimeseriesCollection ResolveMnemonics(LANBEFEN.Timeseries.TimeseriesCollection tsc,
            LANBEFEN.Timeseries.TimeseriesOptions tso);

        [SerializationAttribute(EnumSerializationType.File)]
        public abstract BinaryFileResponse GetClassificationInfoBinary(ulong ClassificationId);


        // SecuritiesInsight

        public abstract SIAccess.MisaTro.SecuritiesInsight.Dictionaries GetSIDicitionaries();

        public abstract SIAccess.MisaTro.SecuritiesInsight.SIFindCompaniesResult
            FindCompanies(string[] selectedCountries,
            char firstCompanyLetter);

        public abstract SIAccess.MisaTro.SecuritiesInsight.SISearchResult
            FindIssuesByCompanyName(string[] selectedCountries,
                string[] companyNames);

        public abstract SIAccess.MisaTro.SecuritiesInsight.SISearchResult
            FindIssuesByAttribute(string attrib,
                SIAccess.MisaTro.SecuritiesInsight.SearchedAttribute kindOfAttrib,
                string[] selectedCountries,
                string[] selectedExchanges,
                string[] selectedConcepts);

        public abstract SIAccess.MisaTro.SecuritiesInsight.SISearchResult2
            FindIssuesByTickerExchConcept(string name,
                string[] selectedCountries,
                string[] selectedExchanges,
                string[] selectedConcepts,
                string starting_company_name);


        //saved searches
        public abstract LANBEFEN.BaseClasses.DIClient.CategorySavedSearchID[] GetSavedSearchesList();
        public abstract string LoadSavedSearch(LANBEFEN.BaseClasses.DIClient.CategorySavedSearchID id);
        public abstract void DeleteSavedSearch(LANBEFEN.BaseClasses.DIClient.CategorySavedSearchID id);
        public abstract void SaveSavedSearch(LANBEFEN.BaseClasses.DIClient.CategorySavedSearchID cssId, string SavedSearch);

        //////////////////////////////////////////////////////
        // DICTIONARIES UPDATE
        //////////////////////////////////////////////////////
        public abstract GetDictionariesTimestampsData GetDictionariesTimestamps();
        public abstract DictionaryUpdateData GetDictionaryValues(long IdDictionary);


        /// <summary>
        /// Execute a whole data update request, if relevant.
        /// </summary>
        [SerializationAttribute(EnumSerializationType.Binary)]
        public abstract LANBEFEN.BaseClasses.UpdateResponse DataUpdate(LANBEFEN.BaseClasses.UpdateRequest request);
    }

}
