/*
 * Connects to the Magellan workspace service once, in the constructor, and forwards every other
 * call unchanged to the resulting WorkspaceClient. The connection uses the service URL from the
 * environment configuration, the login and password given on the command line, and the proxy
 * settings from the common configuration.
 */
using Magellan.Client;
using LANBEFEN.Persistence.Navigation;
using DI.Classes;
using LANBEFEN.BaseClasses;
using LANBEFEN.BaseClasses.Searching;
using GARRALIN.DataInsight.Database.Allatia.Configuration;
using LANBEFEN.Application;
using LANBEFEN.BaseClasses.DIClient;
using LANBEFEN.Persistence.Search;
using LANBEFEN.Timeseries;

namespace Magellan.Proxy
{
    internal class MagellanProxy : IMagellanProxy
    {
        private readonly WorkspaceClient _proxy;
        private readonly User _user;

        /// <summary>
        /// Comes from the user object that ConnectWithProxy returned through its out parameter.
        /// </summary>
        public CachedObjectInfoCollection cachedObjectInfoCollection { get { return _user.cachedObjectInfoCollection; } }

        public MagellanProxy(IConfigProvider config, ICommandLineParser commandLineParser)
        {
            var commandLineParameters = commandLineParser.CurrentParameters;

            var connConfig = new ConnectionConfig
            {
                Host = config.EnvironmentConfig.MagellanProxyServiceUrl,
                UserName = commandLineParameters.Credentials.Login,
                Password = commandLineParameters.Credentials.Password,
                ApplicationName = "EViews",
                ClientVersion = 401012
            };

            var proxyConfig = new Magellan.Client.ProxyConfig
            {
                ProxyUseProxy = config.CommonConfig.UseProxy,
                ProxyDetectProxy = config.CommonConfig.DetectProxySettings,
                ProxyAddress = config.CommonConfig.ProxySettings.Server,
                ProxyPort = config.CommonConfig.ProxySettings.Port,
                ProxyUser = config.CommonConfig.ProxySettings.Username,
                ProxyPassword = config.CommonConfig.ProxySettings.Password,
                IxbetroSupport = config.CommonConfig.ProxySettings.EnableProxyRedirect,
                DisableKeepAlive = config.CommonConfig.ProxySettings.DisableKeepAlive
            };

            // Assigning the readonly _user through an out argument is allowed only because this is
            // the constructor.
            _proxy = WorkspaceClient.ConnectWithProxy(connConfig, out _user, proxyConfig);
            // Timeout and ConnectionTimeout are static on WorkspaceClient, so they are shared by
            // every client in the process; here they are set only after ConnectWithProxy has
            // already returned.
            WorkspaceClient.Timeout = config.CommonConfig.Timeout;
            WorkspaceClient.ConnectionTimeout = config.CommonConfig.ConnectionTimeout;
        }


        /// <summary>
        /// This method and the ones below add no handling, caching or checks, so results and
        /// exceptions from the client reach the caller as they are.
        /// </summary>
        public SearchResult ExecuteSearch(Search search)
        {
            return _proxy.ExecuteSearch(search);
        }

        public SearchResultById ExecuteSearchById(Search search, int maxResults)
        {
            return _proxy.ExecuteSearchById(search, maxResults);
        }

        public SearchResult ExecuteSearchWithinResults(SearchWithinResults request)
        {
            return _proxy.ExecuteSearchWithinResults(request);
        }

        public BinaryFileResponse GetClassificationInfoBinary(ulong classificationId)
        {
            return _proxy.GetClassificationInfoBinary(classificationId);
        }

        public Navigation GetClassificationsInfo(Navigation navigation)
        {
            return _proxy.GetClassificationsInfo(navigation);
        }

        public LANBEFEN.Application.Dictionaries GetDictionaries()
        {
            return _proxy.GetDictionaries();
        }

        public UserProfile GetProfile()
        {
            return _proxy.GetProfile();
        }

        public DIDesktopGlobalsData GetSystemSettings()
        {
            return _proxy.GetSystemSettings();
        }

        public string[] GetVisibleNodes(Navigation nav, ulong target)
        {
            return _proxy.GetVisibleNodes(nav, target);
        }

        public TimeseriesCollection LoadTimeseries(TimeseriesCollection tsc, TimeseriesOptions tso)
        {
            return _proxy.LoadTimeseries(tsc, tso);
        }

        public void Logout()
        {
            _proxy.Logout();
        }

        public void SetProfile(UserProfile profile)
        {
            _proxy.SetProfile(profile);
        }
    }
}
