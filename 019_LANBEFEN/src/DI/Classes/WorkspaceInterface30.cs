/*
 * Declares the remote calls a desktop client can make to the server: key exchange and login,
 * navigation and search, timeseries loading, user profiles, and securities lookups. Each method
 * carries an EncryptionAttribute30, and GetPublicKey and LoadTimeseriesMulti also carry a
 * SerializationAttribute30, so the wire format is set per method rather than per call. Only Login,
 * Login2 and GetSystemSettings are tagged PublicKey, and GetClassificationInfoBinary is the one
 * BinaryFile method; all the others are ZipOnly. GetPublicKey is itself ZipOnly, so the server key
 * can be fetched before any public-key exchange.
 */
using LANBEFEN.Application;
using LANBEFEN.BaseClasses;
using LANBEFEN.Persistence.Navigation;
using LANBEFEN.BaseClasses.DIClient;
using LANBEFEN.BaseClasses.Searching;
using LANBEFEN.Persistence.Search;
using LANBEFEN.Timeseries;
using SIAccess.MisaTro.SecuritiesInsight;
using System.Security.Cryptography;

namespace DI.Classes
{
	/// <summary>
	/// This is the Data.Insight 3.0 WorkspaceInterface.
	/// 
	/// Use Attributes like this:
	/// [EncryptionAttribute30(EncryptionType.ZipOnly)]
	/// [EncryptionAttribute30(EncryptionType.PublicKey)]
	/// 
	/// The client has a public key by detault, so use it sparingly. It's meant for login and logout.
	/// </summary>
	public interface WorkspaceInterface30
	{
		
		
		/// <summary>
		/// Returns the public RSA key of the server
		/// </summary>
		[SerializationAttribute30(SerializationType.BinaryZip)]
		[EncryptionAttribute30(EncryptionType.ZipOnly)]
		RSAParameters GetPublicKey();
		/// <summary>
		/// Sends the credentials, billing code, client version, app name and a SessionKey in one
		/// call under the PublicKey tag.
		/// </summary>
		[EncryptionAttribute30(EncryptionType.PublicKey)]
		User Login(  string username, string password,string billingCode, int clientVersion, string appName, SessionKey sessionKey);
		/// <summary>
		/// Takes its login input as one LoginParameters object, under the same PublicKey tag as
		/// Login.
		/// </summary>
		[EncryptionAttribute30(EncryptionType.PublicKey)]
		User Login2(LoginParameters login);
		/// <summary>
		/// Takes no arguments, yet it is tagged PublicKey rather than ZipOnly, so its settings
		/// reply uses the same scheme as the login calls.
		/// </summary>
		[EncryptionAttribute30(EncryptionType.PublicKey)]
		DIDesktopGlobalsData GetSystemSettings();
		[EncryptionAttribute30(EncryptionType.ZipOnly)]
		void Logout();
		[EncryptionAttribute30(EncryptionType.ZipOnly)]
		DataGroups GetDataGroups();
		[EncryptionAttribute30(EncryptionType.ZipOnly)]
		LANBEFEN.Application.Dictionaries GetDictionaries();
		[EncryptionAttribute30(EncryptionType.ZipOnly)]
		Navigation GetClassifications();
		/// <summary>
		/// The client sends a Navigation and gets a Navigation back, so classification info arrives
		/// on the object the caller passed in rather than through separate calls.
		/// </summary>
		[EncryptionAttribute30(EncryptionType.ZipOnly)]
		Navigation GetClassificationsInfo(Navigation navigation);
		/// <summary>
		/// Returns bare node ids only; use GetVisibleNodesWithState when each node's
		/// ClassificationNode.NodeState is also needed.
		/// </summary>
		[EncryptionAttribute30(EncryptionType.ZipOnly)]
		string[] GetVisibleNodes(Navigation nav,ulong target);
		/// <summary>
		/// VisibleNodes holds its entries in a plain array so the reply can be serialized, each
		/// entry pairing an id with its state.
		/// </summary>
		[EncryptionAttribute30(EncryptionType.ZipOnly)]
		VisibleNodes GetVisibleNodesWithState(Navigation nav,ulong target);
		[EncryptionAttribute30(EncryptionType.ZipOnly)]
		SearchResult ExecuteSearch(Search search);
		[EncryptionAttribute30(EncryptionType.ZipOnly)]
		TimeseriesCollection LoadTimeseries(TimeseriesCollection tsc,TimeseriesOptions tso);
		/// <summary>
		/// One of only two methods that name a serialization type: its request and response go as
		/// gzipped xml.
		/// </summary>
		[SerializationAttribute30(SerializationType.XmlGZip)]
		[EncryptionAttribute30(EncryptionType.ZipOnly)]
		TimeseriesResponse LoadTimeseriesMulti(TimeseriesRequest request);
		/// <summary>
		/// The explorer object goes out and comes back updated; nodeId and leafNode tell the server
		/// which node the update starts from.
		/// </summary>
		[EncryptionAttribute30(EncryptionType.ZipOnly)]
		CountryExplorer UpdateCountryExplorer(CountryExplorer explorer, TimeseriesOptions tso, string nodeId, bool leafNode);
		[EncryptionAttribute30(EncryptionType.ZipOnly)]
		SearchResult SearchConceptTree(CountryExplorer explorer,TimeseriesOptions tso, string keyword);
		[EncryptionAttribute30(EncryptionType.ZipOnly)]
		TablesExplorerResponse ExecuteTablesExplorerRequest( TablesExplorerRequest request );
        [EncryptionAttribute30(EncryptionType.ZipOnly)]
        FavoritesResponse ExecuteFavoritesRequest(FavoritesRequest request);
		[EncryptionAttribute30(EncryptionType.ZipOnly)]
		UserProfile GetProfile();
		/// <summary>
		/// SetProfile returns nothing, while ResetProfile returns the profile, so a caller can
		/// reset and refresh in one round trip.
		/// </summary>
		[EncryptionAttribute30( EncryptionType.ZipOnly ) ]
		void SetProfile( UserProfile profile );
		[EncryptionAttribute30( EncryptionType.ZipOnly ) ]
		UserProfile ResetProfile();

		#region SecurtiesInsight
		[EncryptionAttribute30(EncryptionType.ZipOnly)]
		SearchResult ExecuteSearchWithinResults(SearchWithinResults request);
		/// <summary>
		/// The type is written in full because LANBEFEN.Timeseries is both a namespace and a type
		/// name here.
		/// </summary>
		[EncryptionAttribute30(EncryptionType.ZipOnly)]
		LANBEFEN.Timeseries.Timeseries GetDataPreview(string mnemonic);
		/// <summary>
		/// Takes all mnemonics in one string but returns a collection, unlike GetDataPreview which
		/// returns a single series.
		/// </summary>
		[EncryptionAttribute30(EncryptionType.ZipOnly)]
		TimeseriesCollection GetDataPreviews(string mnemonics);
		[EncryptionAttribute30(EncryptionType.ZipOnly)]
		GetCountriesResponse GetCountries();
		[EncryptionAttribute30(EncryptionType.ZipOnly)]
		TimeseriesCollection ResolveMnemonics(TimeseriesCollection tsc, TimeseriesOptions tso);

		#endregion

		
		/// <summary>
		/// Attachment download test. The biggest amount of traffic generated by the server is unpredictably huge by its nature.
		/// Binary attachments are downloaded using a special stream implementation (HTTPNative),
		/// as opposed to .NET webservices, that make use of temp files, etc.
		/// </summary>
		[EncryptionAttribute30(EncryptionType.BinaryFile)]
		BinaryFileResponse GetClassificationInfoBinary(ulong ClassificationId);

        /// <summary>
        /// Fully qualified because both LANBEFEN.Application and
        /// SIAccess.MisaTro.SecuritiesInsight, imported above, have a Dictionaries type.
        /// </summary>
        [EncryptionAttribute30(EncryptionType.ZipOnly)]
        SIAccess.MisaTro.SecuritiesInsight.Dictionaries GetSIDicitionaries();

        /// <summary>
        /// Narrows companies by the selected countries and a single first letter of the company
        /// name.
        /// </summary>
        [EncryptionAttribute30(EncryptionType.ZipOnly)]
        SIFindCompaniesResult FindCompanies(string[] selectedCountries, char firstCompanyLetter);

        [EncryptionAttribute30(EncryptionType.ZipOnly)]
        SISearchResult FindIssuesByCompanyName(string[] selectedCountries,
                                                        string[] companyNames);

        [EncryptionAttribute30(EncryptionType.ZipOnly)]
        SISearchResult FindIssuesByAttribute(string attrib,
                                                    SearchedAttribute kindOfAttrib,
                                                    string[] selectedCountries,
                                                    string[] selectedExchanges,
                                                    string[] selectedConcepts);

        [EncryptionAttribute30(EncryptionType.ZipOnly)]
        SISearchResult2 FindIssuesByTickerExchConcept(string name, 
                                        string[] selectedCountries, 
                                        string[] selectedExchanges, 
                                        string[] selectedConcepts,
                                        string starting_company_name);

        /// <summary>
        /// The saved-search calls below all use CategorySavedSearchID as the key; a search travels
        /// as a string, returned by LoadSavedSearch and passed to SaveSavedSearch.
        /// </summary>
        [EncryptionAttribute30(EncryptionType.ZipOnly)]
        CategorySavedSearchID[] GetSavedSearchesList();

        [EncryptionAttribute30(EncryptionType.ZipOnly)]
        string LoadSavedSearch(CategorySavedSearchID id);

        [EncryptionAttribute30(EncryptionType.ZipOnly)]
        void DeleteSavedSearch(CategorySavedSearchID id);

        [EncryptionAttribute30(EncryptionType.ZipOnly)]
        void SaveSavedSearch(CategorySavedSearchID cssId, string SavedSearch);

    }
}
