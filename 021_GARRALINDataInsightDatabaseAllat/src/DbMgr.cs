using System;
using System.Runtime.InteropServices;
using EViewsAllatia;
using Microsoft.Practices.Unity;

namespace GARRALIN.DataInsight.Database.Allatia
{
    /// <summary>
    /// The class id is what the host uses to create this manager; changing it breaks registration.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None), Guid("69C02E77-E387-45AE-B6C7-1184C8D5D967")]
    [ComVisible(true), ProgId(DbMgrProgId)]
    public class DbMgr : IDatabaseManager
    {
        private readonly IUnityContainer _container;
        private readonly IDatabaseManagerFacade _facade;
        private readonly IBrowserOpener _browserOpener;

        private const string DbMgrProgId = "GARRALIN.DataInsight.Database.Allatia";
        private const string DbMgrGuid = "69C02E77-E387-45AE-B6C7-1184C8D5D967";

        public DbMgr()
        {
            // Every dependency is resolved from the container built here, since COM creates this
            // class through its parameterless constructor.
            _container = AllatiaExtensionRegistry.InitializeContainer();
            _facade = _container.Resolve<IDatabaseManagerFacade>();
            _browserOpener = _container.Resolve<IBrowserOpener>();
        }

        /// <summary>Method to adjust search string, not implemented and not not used by EViews</summary>
        /// <param name="objectIdPattern">An input-output parameter with a search string</param>
        public void AdjustSearchNamePattern(ref string objectIdPattern)
        {
        }

        /// <summary>Method to close an auxiliary process the launches to select series</summary>
        public void Close()
        {
            _browserOpener.CloseExeIfNecessary();
            // Forces collection so released COM and service objects are freed when the host closes
            // the manager.
            GC.Collect();
        }

        /// <summary>Method to configure preferences from an INI file</summary>
        /// <param name="server">An input parameter with path to a config file. This should be the user .ini (e:gStuff\EViews7\Allatia.ini) The allatia_options.ini file (w:umath\eviewsedx_options.ini) is checked for first if not used. If not available, the preferences are applied.</param>
        /// <param name="username">An input-output parameter to overwrite login from an INI file</param>
        /// <param name="password">An input-output parameter to overwrite password from an INI file</param>
        /// <param name="prefs">An input-output parameter to overwrite application name from an INI file</param>
        /// <returns>True if successful, false if not</returns>
        public bool ConfigurePreferences(string server, string username, string password, out string prefs)
        {
            if (_facade.ConfigurePreferences(server, username, password, out prefs))
            {
                // Preferences are applied only when the facade accepted the configuration.
                SetPreferences(prefs);
                return true;
            }

            return false;
        }

        public bool CopyDb(string srcDatabaseId, string destDatabaseId, string server, string username, string password, bool overwrite)
        {
            return false;
        }

        public bool DeleteDb(string databaseId, string server, string username, string password)
        {
            return false;
        }

        public object GetAttributes(string clientInfo)
        {
            return _facade.GetAttributes(clientInfo);
        }

        /// <summary>Method should return a list of Allatia servers</summary>
        /// <param name="server">An input parameter containing a single Allatia server</param>
        /// <param name="username">An input parameter containing the associated username for server</param>
        /// <param name="password">An input parameter containing the associated password for server</param>
        /// <returns>A vector/column-table of the Allatia databases avaliable on the server</returns>
        public object GetDatabaseIds(string server, string username, string password)
        {
            // An empty string tells the host no database list is offered.
            return string.Empty;
        }

        /// <summary>Method to open a new or existing allatia "database"</summary>
        /// <param name="databaseId">An input parameter containing the allatia database name</param>
        /// <param name="oc_mode"><item>OC_OPEN - Throws an error if the specified allatia database does not exist</item>;<item>OC_CREATE - Throws an error if the specified allatia database already exists</item>;<item>OC_OPENTMP - Creates a new temporary database if the database does not exist.</item></param>
        /// <param name="rw_mode"><item>ReadOnly - opens the database for read-only access</item><item>ReadWrite - opens the database for read-write access</item></param>
        /// <param name="server">An input parameter containing an allatia server, the address of the Magellan web service</param>
        /// <param name="username">An input parameter containing the username to login to the allatia server.</param>
        /// <param name="password">An input parameter containing the password credentials to login to the allatia server</param>
        /// <returns>An open allatia "database" object. NULL is returned on error.</returns>
        public IDatabase OpenDb(string databaseId, OpenCreateMode oc_mode, ReadWriteMode rw_mode, string server, string username, string password)
        {
            return _facade.OpenDb(databaseId, oc_mode, rw_mode, server, username, password);
        }

        public bool ProposeName(ref string objectId, DbFormat destFormat, string destFreqInfo)
        {
            return _facade.ProposeName(ref objectId, destFormat, destFreqInfo);
        }

        public bool RenameDb(string srcDatabaseId, string destDatabaseId, string server, string username, string password)
        {
            return false;
        }

        /// <summary>Method to set additional preferences via an INI configuration file that was created previously.</summary>
        /// <param name="prefs">An input parameter with a preferences file name</param>
        public void SetPreferences(string prefs)
        {
        }
    }
}
