using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.ServiceModel;
using System.ServiceModel.Channels;
using System.ServiceModel.Description;
using System.Windows.Threading;
using System.Xml;
using DbExt;
using EViewsAllatia;
using GARRALIN.DataInsight.Database.Allatia.Contracts;
using GARRALIN.DataInsight.Database.Allatia.Magellan;
using GARRALIN.DataInsight.Database.Allatia.Translators;

namespace GARRALIN.DataInsight.Database.Allatia
{
    /// <summary>This class exposes EViews database methods, calling corresponding methods in Magellan web service</summary>
    public class Db : IDatabase
    {
        private const int SW_SHOWNORMAL = 1;
        private const int SW_SHOW = 5;

        /// <summary>Reference to an instance of <see cref="IDatabaseService" /> class, registered in WCF container</summary>
        private ServiceHost _serviceHost;

        /// <summary>Service instance passed down to the WCF container</summary>
        private ServiceGARRALINDatabaseAllatia _service;

        /// <summary>A collection of last selected set of series in the browser</summary>
        private ITimeSeriesCollection _lastSearch;

        /// <summary>A pointer to db browser from Base library</summary>
        public DbBrowser Browser { get; private set; }

        /// <summary>Cache of the series returned by searches, keyed by object id</summary>
        private readonly IDictionary<string, EViewsTimeSeries> _seriesCache;

        /// <summary>Service instance</summary>
        private readonly Service _ws;

        /// <summary>Credentials instance</summary>
        private readonly ICredentials _credentials;

        /// <summary>Error handler instance</summary>
        private readonly IErrorHandler _errorHandler;

        /// <summary>Browser opener instance</summary>
        private readonly IBrowserOpener _browserOpener;

        /// <summary>Identity translator instance</summary>
        private readonly IIdentityTranslator _identityTranslator;

        /// <summary>Attribute translator</summary>
        private readonly IAttributeTranslator _attributeTranslator;

        /// <summary>Object reader instance</summary>
        private readonly IMagellanObjectReader _objectReader;

        /// <summary>Interface to the magellan context: attribute names, commands, monitor</summary>
        private readonly IMagellanContextAccessor _contextAccessor;

        /// <summary>Initializes a new instance of a series collection class</summary>
        /// <param name="ws">Web service instance</param>
        /// <param name="credentials">Credentials to connect to the web service</param>
        /// <param name="errorHandler">Instance of the error handler</param>
        /// <param name="browserOpener">Instance of the browser opener</param>
        /// <param name="contextAccessor">Instance of the magellan context accessor</param>
        /// <param name="identityTranslator">Instance of the identity translator</param>
        /// <param name="attributeTranslator">Instance of the attribute translator</param>
        /// <param name="objectReader">Instance of the object reader</param>
        public Db(Service ws, ICredentials credentials, IErrorHandler errorHandler, IBrowserOpener browserOpener, IMagellanContextAccessor contextAccessor, IIdentityTranslator identityTranslator, IAttributeTranslator attributeTranslator, IMagellanObjectReader objectReader)
        {
            _ws = ws;
            _credentials = credentials;
            _errorHandler = errorHandler;
            _browserOpener = browserOpener;
            _contextAccessor = contextAccessor;
            _identityTranslator = identityTranslator;
            _attributeTranslator = attributeTranslator;
            _objectReader = objectReader;

            // A concurrent dictionary because searches arrive from the browser over the pipe while
            // the host reads on its own thread.
            _seriesCache = new ConcurrentDictionary<string, EViewsTimeSeries>();

            // The pipe endpoint is opened as soon as the database object exists so the browser can
            // hand over selections at any time.
            OpenHostIfNecessary();
        }

        [DllImport("User32.dll")]
        static extern bool ShowWindowAsync(IntPtr hWnd, int cmdShow);

        [DllImport("User32.dll")]
        static extern bool SetForegroundWindow(IntPtr hWnd);

        #region IDatabase Members

        /// <summary>Method to start a write transaction for multiple series</summary>
        /// <param name="label">A transaction name</param>
        public void BeginWrite(string label)
        {
            throw new NotSupportedException();
        }

        /// <summary>Method reserved for future use</summary>
        public void Close()
        {
            // Closing a host that is already faulted can throw; the failure is ignored so the
            // browser process is still closed.
            if (_serviceHost != null)
            {
                try
                {
                    _serviceHost.Close();
                }
                catch (Exception)
                {
                }
            }
            
            _browserOpener.CloseExeIfNecessary();
        }

        /// <summary>Method to copies a series within a database</summary>
        /// <param name="srcObjectId">An input parameter holding the name of the series to be copied</param>
        /// <param name="destObjectId">An input-output parameter holding the destination name of the series</param>
        /// <param name="overwrite">An input parameter indicating if an existing series named destObjectId can be overwritten</param>
        public void CopyObject(string srcObjectId, ref string destObjectId, bool overwrite = false)
        {
            throw new NotSupportedException();
        }

        /// <summary>Method to delete a series in a database</summary>
        /// <param name="objectId">An input parameter holding the name of the series to be deleted</param>
        public void DeleteObject(string objectId)
        {
            throw new NotSupportedException();
        }

        /// <summary>Method to execute a command returned by GetCommandIds</summary>
        /// <param name="commandId">An input parameter with the command name</param>
        /// <param name="args">An input parameter with the command arguments</param>
        public object DoCommand(string commandId, object args)
        {
            return null;
        }

        /// <summary>Method to ends a write transaction for multiple series</summary>
        /// <param name="reserved">Parameter reserved for future use</param>
        public void EndWrite(int reserved)
        {
            throw new NotSupportedException();
        }

        /// <summary>Method to gets database-wide attributes (e.g. summary statistics)</summary>
        public object GetAttributes()
        {
            throw new NotSupportedException();
        }

        /// <summary>Method to get a list of commands that can be invoked through the DoCommand(), e.g. "Server==server Login==xxx Password==yyy Preferences=\eviews\allatia_options.ini")</summary>
        public object GetCommandIds()
        {
            return null;
        }

        /// <summary>Method to define additional series attributes (e.g. Revisions) or ask update for some of them (i.e. "Banks;Scale;ExplorerLabel")</summary>
        /// <param name="attributeList">An input-output parameter defining a list of attributes</param>
        /// <param name="delim">A character indicating the delimiter or the attribute list e.g. ','</param>
        /// <param name="scanForCustom">True means that an update is required for previously added custom attributes</param>
        public void ListObjectAttributes(ref string attributeList, string delim, ref bool scanForCustom)
        {
            if (scanForCustom)
            {
                // Appends the three custom attribute names with the host's delimiter; e.g. "name"
                // and "," give "name,Banks,Scale,ExplorerLabel".
                attributeList = string.Format("{0}{1}{2}{1}{3}{1}{4}", attributeList, delim, "Banks", "Scale", "ExplorerLabel");
            }
        }

        /// <summary>Method to fetch the specified series</summary>
        /// <param name="objectId">An input parameter holding the name of the series to be read</param>
        /// <param name="destFreqInfo">An input parameter indicating the destination frequency</param>
        /// <param name="attr">An output parameter with an array of the series attributes</param>
        /// <param name="vals">An output parameter with an array of the series values</param>
        /// <param name="ids">An output parameter with an array of the series revisions, old values (i.e. "20130102034153")</param>
        public void ReadObject(string objectId, string destFreqInfo, out object attr, out object vals, out object ids)
        {
            var seriesId = _identityTranslator.ToSytanix(objectId, destFreqInfo);
            // Must run before the read: a series found by a search supplies its series type when
            // the requested id left it blank.
            CheckAndMergeWithCache(objectId, seriesId);

            DateTime? startDate;
            DateTime? endDate;
            // Date limits come from the frequency text; unparsable or short text leaves both null,
            // meaning the full range.
            GetDatePeriod(destFreqInfo, out startDate, out endDate);

            _objectReader.GetOneSeries(seriesId, startDate, endDate, out attr, out vals, out ids, true);
        }

        /// <summary>Method to fetch attributes for the specified series</summary>
        /// <param name="objectId">An input parameter holding the name of the series to be read</param>
        /// <param name="destFreqInfo">An input parameter indicating the destination frequency</param>
        /// <param name="attr">An output parameter with an array of the series attributes</param>
        public void ReadObjectAttributes(string objectId, string destFreqInfo, out object attr)
        {
            var seriesId = _identityTranslator.ToSytanix(objectId, destFreqInfo);
            // Attributes of series picked in the browser are served from the cache without a
            // service call.
            var cachedSeries = GetSeriesFromCache(objectId);
            if (cachedSeries != null)
            {
                attr = cachedSeries.Attributes;
                return;
            }

            object value;
            object revision;
            _objectReader.GetOneSeries(seriesId, null, null, out attr, out value, out revision, false);
        }

        /// <summary>Method to fetch the specified set of series</summary>
        /// <param name="objectIds">An input parameter holding an array of the series names to be read</param>
        /// <param name="destFreqInfo">An input parameter indicating the destination frequency</param>
        /// <param name="attr">An output parameter with a 2D array of the series attributes</param>
        /// <param name="vals">An output parameter with a 2D array of the series values</param>
        /// <param name="ids">An output parameter with a 2D array of the series revisions, old values (i.e. "20130102034153")</param>
        public void ReadObjects(object objectIds, object destFreqInfo, out object attr, out object vals, out object ids)
        {
            // The host passes parallel string arrays; a mismatched length of the frequency array
            // throws here.
            var idArray = (string[])objectIds;
            var freqArray = (string[])destFreqInfo;

            var seriesArray = new SytanixSeriesIdForRefresh[idArray.Length];

            for (var i = 0; i < idArray.Length; i++)
            {
                var series = _identityTranslator.ToSytanix(idArray[i], freqArray[i]);
                CheckAndMergeWithCache(idArray[i], series);
                seriesArray[i] = series;
            }

            object[] attr1, vals1, ids1;
            // Batch reads are not limited by dates, unlike single reads.
            _objectReader.GetManySeries(seriesArray, null, null, out attr1, out vals1, out ids1, true);

            attr = attr1;
            vals = vals1;
            ids = ids1;
        }

        /// <summary>Method to renames the series in the database</summary>
        /// <param name="srcObjectId">An input parameter holding the name of the series to be renamed</param>
        /// <param name="destObjectId">An input parameter holding the destination name of the series</param>
        public void RenameObject(string srcObjectId, string destObjectId)
        {
            throw new NotSupportedException();
        }

        /// <summary>Method to aborts a database search in progress</summary>
        public void SearchAbort()
        {
            _lastSearch = null;
        }

        /// <summary>Method to query a database based on series attributes</summary>
        /// <param name="searchExpression">An input parameter with a search expression (i.e. "Region == Scotland, Source == WEO")</param>
        /// <param name="attrNames">An input parameter with a list of attribute names to be returned by SearchNext (i.e. "Last Updated", "Released", "Source")</param>
        public void SearchByAttributes(string searchExpression, string attrNames)
        {
            throw new NotSupportedException();
        }

        /// <summary>Method to bring up a GUI database browser for searching</summary>
        /// <param name="browserArgs">An input parameter. Unused for the demo database</param>
        /// <param name="attrNames">An output parameter with a list of attribute names to be returned by SearchNext</param>
        public object SearchByBrowser(object browserArgs, out string attrNames)
        {
            CreateAndPrepareBrowser();
            attrNames = "freq,start,end,last_update,description,source";
            return Browser;
        }

        /// <summary>Method to fetch the series matching an attribute search criteria specified by SearchByAttributes or the selected series in SearchByBrowser.</summary>
        /// <param name="objectId">An input parameter where series name will be returned</param>
        /// <param name="attr">An input parameter where array of the series attributes will be returned</param>
        /// <returns>True if successful, false if not</returns>
        public bool SearchNext(out string objectId, out object attr)
        {
            // Fails with NullReferenceException if no selection was handed over or the search was
            // aborted.
            if (!_lastSearch.MoveNext())
            {
                objectId = null;
                attr = null;
                return false;
            }

            var series = _lastSearch.Current;
            objectId = series.ObjectId;
            attr = series.Attributes;

            if (_seriesCache != null)
            {
                // Every series the host enumerates is cached so later reads can reuse its series
                // type and attributes.
                _seriesCache[objectId] = series;
            }

            return true;
        }

        /// <summary>Method to set database-wide attributes (e.g. summary statistics)</summary>
        /// <param name="attr">An input parameter with database-wide attributes</param>
        public void SetAttributes(object attr)
        {
            throw new NotSupportedException();
        }

        /// <summary>Method to write a single series to a database</summary>
        /// <param name="objectId">An input-output parameter that holds the name of the series to be written</param>
        /// <param name="attr">An input parameter with an array of the series attributes</param>
        /// <param name="vals">An input parameter with an array of the series values</param>
        /// <param name="ids">An input parameter with an array of the series revisions, old values (i.e. "20130102034153")</param>
        /// <param name="overwriteMode">An input parameter indicating if an existing series named objectId can be overwritten</param>
        public void WriteObject(ref string objectId, object attr, object vals, object ids, WriteType overwriteMode)
        {
            throw new NotSupportedException();
        }

        /// <summary>Method to write a set of series to a database.</summary>
        /// <param name="errors">An output parameter with series names which failed to be written</param>
        /// <param name="objectIds">An input-output parameter that holds the names of the series to be written</param>
        /// <param name="attr">An input parameter with a 2D array of the series attributes</param>
        /// <param name="vals">An input parameter with a 2D array of the series values</param>
        /// <param name="ids">An input parameter with a 2D array of the series revisions, old values (i.e. "20130102034153")</param>
        /// <param name="overwriteMode">An input parameter indicating if an existing series named objectIds can be overwritten</param>
        public void WriteObjects(out object errors, ref object objectIds, object attr, object vals, object ids, WriteType overwriteMode)
        {
            throw new NotSupportedException();
        }

        #endregion

        #region Private methods

        private void CreateAndPrepareBrowser()
        {
            Browser = new DbBrowser
                {
                    Callback = (id, args) =>
                    {
                        switch (id)
                        {
                            case MessageId.Exit: return "Exit";
                            case MessageId.AddSelected: return "Add";
                            case MessageId.CopySelected: return "Copy";
                            case MessageId.DragSelected: return "Drag";
                            case MessageId.Activate:
                                // Activation starts the companion browser if it is not already
                                // running.
                                _browserOpener.OpenExeIfNecessary(_credentials, false);
                                return "Activate";
                            default:
                                throw new ArgumentOutOfRangeException("id");
                        }
                    }
                };
        }

        /// <summary>The service is opened when COM is initiated. It is tried to be opened every time it's accessed.</summary>
        private void OpenHostIfNecessary()
        {
            // Reuses the host unless it faulted or is shutting down; in those states a fresh host
            // and service instance replace it.
            if (_serviceHost != null && _serviceHost.State != CommunicationState.Faulted && _serviceHost.State != CommunicationState.Closing && _serviceHost.State != CommunicationState.Closed)
            {
                return;
            }

            // The current dispatcher is captured so calls arriving over the pipe can be marshalled
            // back to the thread that created this object.
            _service = new ServiceGARRALINDatabaseAllatia(this, Dispatcher.CurrentDispatcher, _contextAccessor);
            _serviceHost = new ServiceHost(_service, new Uri("net.pipe://localhost/EViewsDataNavigation"));
            _serviceHost.AddServiceEndpoint(typeof(IServiceGARRALINDatabaseAllatia), CreateBinding(), "AllatiaInteractionService");

            var metadataBehavior = _serviceHost.Description.Behaviors.Find<ServiceMetadataBehavior>();
            if (metadataBehavior != null)
            {
                // Metadata publishing over HTTP is turned off since the endpoint is only a local
                // named pipe.
                metadataBehavior.HttpGetEnabled = false;
            }

            _serviceHost.Open();
        }

        /// <summary>Notify the client that the results of a search are ready</summary>
        /// <param name="series">A clollection of series selected in the EVviews browser</param>
        /// <returns>Null if successful, an exception if not</returns>
        public Exception SeriesLoaded(ITimeSeriesCollection series)
        {
            try
            {
                // Stored before notifying the host, because the add message makes it call
                // SearchNext on this collection.
                _lastSearch = series;

                if (_lastSearch != null && Browser != null)
                {
                    // Exceptions are returned, not thrown, so the failure travels back to the
                    // browser over the pipe instead of faulting the channel.
                    Browser.SendActivateMessage();
                    Browser.SendAddSelectedMessage();
                }
            }
            catch (Exception ex)
            {
                return ex;
            }

            return null;
        }

        /// <summary>Bring up EViews and set it to the foreground</summary>
        /// <returns>Null if successful, an exception if not</returns>
        public Exception Show()
        {
            try
            {
                // Show our main window
                var process = Process.GetCurrentProcess();
                // Restores the host's main window if minimised, then brings it to the front.
                ShowWindowAsync(process.MainWindowHandle, SW_SHOW);
                SetForegroundWindow(process.MainWindowHandle);
            }
            catch (Exception ex)
            {
                return ex;
            }

            return null;
        }

        private EViewsTimeSeries CheckAndMergeWithCache(string objectId, SytanixSeriesId seriesId)
        {
            var cachedSeries = GetSeriesFromCache(objectId);
            // Only a blank series type is filled from the cache; an explicit type given by the
            // caller wins.
            if (cachedSeries != null && seriesId.SeriesType.IsBlank())
            {
                seriesId.SeriesType = cachedSeries.SeriesType;
            }

            return cachedSeries;
        }

        private EViewsTimeSeries GetSeriesFromCache(string objectId)
        {
            // Search term
            EViewsTimeSeries cachedSeries;
            if (_seriesCache != null && objectId != null && _seriesCache.TryGetValue(objectId, out cachedSeries))
            {
                return cachedSeries;
            }
            return null;
        }

        private static Binding CreateBinding()
        {
            // Large limits and long timeouts let the browser send big selections and keep the idle
            // pipe open indefinitely.
            var binding = new NetNamedPipeBinding
            {
                SendTimeout = TimeSpan.FromMinutes(30),
                ReceiveTimeout = TimeSpan.MaxValue,
                CloseTimeout = TimeSpan.FromMinutes(30),
                MaxReceivedMessageSize = int.MaxValue,
                MaxBufferSize = int.MaxValue,
                MaxBufferPoolSize = 20000000,
                ReaderQuotas = new XmlDictionaryReaderQuotas
                {
                    MaxArrayLength = 200000000,
                    MaxBytesPerRead = 20000000,
                    MaxDepth = 20000000,
                    MaxNameTableCharCount = 20000000,
                    MaxStringContentLength = 20000000
                }
            };
            return binding;
        }

        private static void GetDatePeriod(string destFreqInfo, out DateTime? startDate, out DateTime? endDate)
        {
            startDate = null;
            endDate = null;
            // Expects space-separated text with the start and end dates in the second and third
            // fields; each date is parsed on its own, so one can be set while the other stays
            // null.
            var dates = destFreqInfo.Split(new[] { ' ' });
            if (dates.Length >= 3)
            {
                DateTime sDt;
                if (DateTime.TryParse(dates[1], out sDt))
                {
                    startDate = sDt;
                }

                DateTime eDt;
                if (DateTime.TryParse(dates[2], out eDt))
                {
                    endDate = eDt;
                }
            }
        }

        #endregion
    }
}
