/*
 * Serves database-manager calls by lazily loading configuration into the shared web service
 * client, logging in through GetContext and returning Db objects built on that client. Each public
 * method first runs InitConfigurationIfNecessary, which sets the URL, decompression, timeout and
 * proxy once. GetContext reuses the login cached in ICredentials and calls the service only when
 * the login or password differs from it. It stores new values only after the service reports no
 * error. Configured times are multiplied by 1000 before they reach the client.
 */
using System.Runtime.InteropServices;
using EViewsAllatia;
using GARRALIN.DataInsight.Database.Allatia.Configuration;
using GARRALIN.DataInsight.Database.Allatia.Contracts;
using GARRALIN.DataInsight.Database.Allatia.Magellan;
using GARRALIN.DataInsight.Database.Allatia.Translators;

namespace GARRALIN.DataInsight.Database.Allatia
{
    public class DatabaseManagerFacade : IDatabaseManagerFacade
    {
        private readonly Service _ws;
        private readonly IConfigProvider _configProvider;
        private readonly IBrowserOpener _browserOpener;
        private readonly IErrorHandler _errorHandler;
        private readonly ICredentials _credentials;
        private readonly ISettings _settings;
        private readonly IMagellanContextAccessor _contextAccessor;
        private readonly IIdentityTranslator _identityTranslator;
        private readonly IAttributeTranslator _attributeTranslator;
        private readonly IMagellanObjectReader _objectReader;

        /// <summary>
        /// Set only after the whole setup succeeds, so a failed Load or proxy setup is tried again
        /// on the next call.
        /// </summary>
        private bool _wasConfigurationInitCalled;

        public DatabaseManagerFacade(Service ws,
            IConfigProvider configProvider,
            IBrowserOpener browserOpener,
            IErrorHandler errorHandler,
            ICredentials credentials,
            ISettings settings,
            IMagellanContextAccessor contextAccessor,
            IIdentityTranslator identityTranslator,
            IAttributeTranslator attributeTranslator,
            IMagellanObjectReader objectReader)
        {
            _ws = ws;
            _configProvider = configProvider;
            _browserOpener = browserOpener;
            _errorHandler = errorHandler;
            _credentials = credentials;
            _settings = settings;
            _contextAccessor = contextAccessor;
            _identityTranslator = identityTranslator;
            _attributeTranslator = attributeTranslator;
            _objectReader = objectReader;
        }

        private void InitConfigurationIfNecessary()
        {
            if (_wasConfigurationInitCalled)
                return;

            _configProvider.Load();

            _ws.Url = _configProvider.EnvironmentConfig.MagellanApiServiceUrl;
            _ws.EnableDecompression = true;
            _ws.Timeout = GetTimeout();

            HttpProxy.SetupHTTPProxy(_ws, HttpProxyConfig());
            _wasConfigurationInitCalled = true;
        }

        public bool ConfigurePreferences(string server, string username, string password, out string prefs)
        {
            InitConfigurationIfNecessary();

            // A blank username falls back to the cached login. The cached password is used only
            // when the login matches, so a different user with a blank password reaches GetContext
            // blank and gets the login COMException.
            if (username.IsBlank())
                username = _credentials.Login;
            if (password.IsBlank() && username == _credentials.Login)
                password = _credentials.Password;

            GetContext(username, password);

            // For example, Timeout 30 and SeriesPerEViewsRead 50 give
            // "timeout:30000;readblocksize:50;appname:" followed by the configured application
            // name.
            prefs = "timeout:" + GetTimeout() + ";readblocksize:" + GetReadBlockSize() +
                    ";appname:" + _configProvider.EnvironmentConfig.ApplicationName;
            return true;
        }

        public IDatabase OpenDb(string databaseId, OpenCreateMode oc_mode, ReadWriteMode rw_mode,
                                       string server, string username, string password)
        {
            InitConfigurationIfNecessary();

            string dbId = databaseId.Trim().ToUpper();

            // returns IDB-class instance
            GetContext(username, password);
            // Unlike ConfigurePreferences, the caller's username and password go to GetContext
            // without fallback. Each call returns a new Db over the same client and credentials
            // objects.
            return new Db(_ws, _credentials, _errorHandler, _browserOpener, _contextAccessor, _identityTranslator, _attributeTranslator, _objectReader);
        }

        public object GetAttributes(string clientInfo)
        {
            InitConfigurationIfNecessary();

            // The descriptor is a fixed comma-separated list; only readblocksize comes from
            // configuration.
            return "name=Contoso Economics" +
                         ", description=Contoso Economics Database" +
                         ",type=Contoso Economics" +
                         ", server=Contoso Economics Server" +
                         ", login=user|pass" +
                         ", readblocksize=" + GetReadBlockSize() +
                         ",search=browser" +
                         ", nocreate, readonly" +
                         ", sig=ALLATIA_SIGNATURE_PLACEHOLDER"
                         ;
         }

        /// <summary>
        /// Edits objectId in place and returns false on every path. For DbEViews7, "GDP.Q#2" with
        /// destFreqInfo translated to "Q" is cut at the '#' to "GDP.Q", splits into "GDP" and "Q",
        /// and ends as "GDP" because the suffix matches. D and D7 count as the same frequency.
        /// DbEViews5, DbEViews3 and unlisted formats keep the name, and the value -1 only gets the
        /// '#' cut.
        /// </summary>
        public bool ProposeName(ref string objectId, DbFormat destFormat, string destFreqInfo)
        {
            InitConfigurationIfNecessary();

            const int foundIndex = -1;

            if (destFormat == DbFormat.DbEViews5 || destFormat == DbFormat.DbEViews3)
            {
            }
            else if (destFormat == DbFormat.DbEViews7)
            {
                // object name for export databases must not contain '#' character
                int n = objectId.IndexOf('#');
                if (n >= 0)
                    objectId = objectId.Substring(0, n);

                string[] splittedId = objectId.Split(new[] { '.' });
                // Only an identifier with exactly one dot is considered; "A.B.C" or a name without
                // a dot keeps its text after the '#' cut.
                if (splittedId.Length == 2)
                {
                    string newName = splittedId[1];
                    string newFrequency = _identityTranslator.EViewsFreqInfoToSytanixVersion(destFreqInfo);

                    bool frequenciesMath = newName == newFrequency ||
                                           newName == "D7" && newFrequency == "D" ||
                                           newName == "D" && newFrequency == "D7";
                    if (frequenciesMath)
                    {
                        objectId = splittedId[0];
                    }
                }
            }
            else if (destFormat == (DbFormat)foundIndex)
            {
                // object name for export databases must not contain '#' character
                int n = objectId.IndexOf('#');
                if (n >= 0)
                    objectId = objectId.Substring(0, n);
            }

            return false;
        }

        private void GetContext(string username, string password)
        {
            // A blank login or password is rejected with the same COMException code that
            // ErrorHandler raises for an invalid user or password.
            if (username.IsBlank() || password.IsBlank())
                throw new COMException(string.Empty, -2147220688);

            if (username == _credentials.Login && password == _credentials.Password) 
                return; // login and password have not changed - no need for GetContext

            try
            {
                // The connection timeout applies only to this service call; finally restores the
                // normal timeout whether the call succeeds or throws.
                _ws.Timeout = GetConnectionTimeout();
                ExceptionInformation exceptionInformation;
                Magellan.MnemonicPreference? preference;
                _ws.GetContext(username, password, _configProvider.EnvironmentConfig.ApplicationName, out preference, out exceptionInformation);

                // Credentials are cached only after the service's error information passes, so a
                // rejected login never replaces the previously cached pair.
                _errorHandler.HandleMagellanErrorInformation(exceptionInformation);
                _credentials.Login = username;
                _credentials.Password = password;
            }
            catch (System.Web.Services.Protocols.SoapException exception)
            {
                if (_errorHandler.HandleLoginExceptions(exception))
                {
                    _credentials.Clear();
                }
                else
                {
                    _errorHandler.HandleMagellanGetContextError(exception);
                }
            }
            catch (System.Exception exception)
            {
                // COMExceptions raised by the error handler inside the try pass through unchanged;
                // any other failure is wrapped as a context error.
                if (exception is COMException)
                    throw;
                _errorHandler.HandleMagellanGetContextError(exception);
            }
            finally
            {
                _ws.Timeout = GetTimeout();
            }
        }

        private int GetTimeout()
        {
            return _configProvider.CommonConfig.Timeout * 1000;
        }

        private int GetConnectionTimeout()
        {
            return _configProvider.CommonConfig.ConnectionTimeout * 1000;
        }

        private int GetReadBlockSize()
        {
            return _configProvider.CommonConfig.SeriesPerEViewsRead;
        }

        private ProxyConfig HttpProxyConfig()
        {
            // IxbetroSupport is always true here, so SetupHTTPProxy never takes its early return.
            // ProxyPort stays a string and is parsed only when a manual proxy is used.
            var httpProxyConfig = new ProxyConfig
                                      {
                                          ProxyUseProxy = _configProvider.CommonConfig.UseProxy,
                                          ProxyDetectProxy = _configProvider.CommonConfig.DetectProxySettings,
                                          ProxyAddress = _configProvider.CommonConfig.ProxySettings.Server,
                                          ProxyPort = _configProvider.CommonConfig.ProxySettings.Port,
                                          ProxyUser = _configProvider.CommonConfig.ProxySettings.Username,
                                          ProxyPassword = _configProvider.CommonConfig.ProxySettings.Password,
                                          IxbetroSupport = true
                                      };

            return httpProxyConfig;
        }
    }
}
