/*
 * Fills the preview chart and grid for one series, downloading the series values on a
 * BackgroundWorker when they are not yet loaded. UpdateGraphPreview clears the view through the
 * callback, then either shows the series at once or records it as the newest request in
 * _backgroundRequest and starts the worker if it is idle. DoWork loads the values through the
 * proxy and, if a newer series was requested meanwhile, loads that one too before finishing.
 * WorkCompleted shows the result on the dispatcher only if it still matches the newest request,
 * and DownloadComplete then clears the request.
 */
using System;
using System.ComponentModel;
using System.Reflection;
using System.Windows.Threading;
using LANBEFEN.Timeseries;
using LANBEFEN.Timeseries.Utility;
using log4net;
using Models.Timeseries;
using Magellan.Proxy;
using LANBEFEN.Persistence.Search;

namespace Magellan.Graph
{
    //Controller for Getting series data from Magellan services
    public class GraphPreviewHelper:IGraphPreviewHelper
    {
        private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        private readonly IGraphPreviewSettings _settings;
        private readonly IMagellanProxy _proxy;
        private readonly BackgroundWorker _worker;
        /// <summary>
        /// Captured from the constructing thread, so the helper has to be built on the thread that
        /// owns the chart for DownloadComplete to run there.
        /// </summary>
        private readonly Dispatcher _dispatcher;

        private delegate void DownloadCompleteDelegate(BackgroundRequest br);
        /// <summary>
        /// Newest pending request, shared between the UI side and the worker thread; it is null
        /// once its result has been shown.
        /// </summary>
        private BackgroundRequest _backgroundRequest;
        #region Initialize
        public GraphPreviewHelper(IGraphPreviewSettings settings, IMagellanProxy proxy)
        {
            _settings = settings;
            _proxy = proxy;
            _worker = new BackgroundWorker { WorkerReportsProgress = true };
            _worker.DoWork += DoWork;            
            _worker.RunWorkerCompleted += WorkCompleted;
            _dispatcher = Dispatcher.CurrentDispatcher;
        }
        #endregion
        /// <summary>
        /// Looks the long frequency name up in the Frequency table; a name missing from it makes
        /// the lookup or the cast fail with an exception.
        /// </summary>
        private Frequency.FrequencyCode GetFrequencyCode(string frequencyName)
        {
            return (Frequency.FrequencyCode) Frequency.dictCodesByLONGNAME[frequencyName];
        }

        public GraphPreviewAdjuster GetAdjuster(ITimeseriesModel series)
        {
            // The series length serves as both the maximum and the initial display count, with a
            // minimum of two; StartDate and EndDate must have values.
            return new GraphPreviewAdjuster(GetFrequencyCode(series.Frequency), series.Values.Length, series.StartDate.Value, series.EndDate.Value, 2, series.Values.Length);
        }

        public void ConvertToDataPoints(ITimeseriesModel series, Action<DateTime, double> actionOnDataPoint, out bool areAllNA)
        {
            areAllNA = true;
            var freqCode = GetFrequencyCode(series.Frequency);
            var date = series.StartDate.Value;

            // Dates are not stored in the series: each value's date comes from stepping forward
            // one period from the start date. Values outside the settings range become NaN, so
            // with a range of minus to plus 1e27 a value of 2e27 is plotted as missing. areAllNA
            // stays true for an empty series or for one holding only NaN values.
            for (int i = 0; i < series.Values.Length; i++)
            {
                double value = series.Values[i];
                if(value > _settings.MaxValue || value < _settings.MinValue)
                    value = double.NaN;

                if(!double.IsNaN(value))
                    areAllNA = false;

                // With a null action the loop still computes areAllNA.
                if (actionOnDataPoint != null)
                    actionOnDataPoint.Invoke(date, value);

                date = Frequency.GetNextDate(date, freqCode);
            }
        }

        public void UpdateGraphPreview(ITimeseriesModel series, Action<ITimeseriesModel, IGraphPreviewSettings, IGraphPreviewHelper> showSeriesCallback)
        {
            try
            {
                //Clear the DataGrid and Chart
                showSeriesCallback(null, _settings, this);

                if (series.HasValuesDownloaded)
                {
                    showSeriesCallback(series, _settings, this);
                }
                else
                {
                    // The worker is started only when idle; a busy worker picks up this newer
                    // request itself when it compares against _backgroundRequest.
                    SetBackgroundRequest(series, showSeriesCallback);

                    //Show the white screen
                    showSeriesCallback(null, _settings, this);

                    if (!_worker.IsBusy)
                    {
                        _worker.RunWorkerAsync(_backgroundRequest);
                    }
                }
            }
            catch (Exception exc)
            {
                Log.Error("UpdateGraphPreview", exc);
            }
        }

        #region Background Worker
        private class BackgroundRequest
        {
            public ITimeseriesModel Series;
            public Action<ITimeseriesModel, IGraphPreviewSettings, IGraphPreviewHelper> Callback;
        }

        /// <summary>
        /// Downloads the requested series, then repeats for _backgroundRequest while it points to a
        /// different series, so rapid selection changes are served in one run. e.Result holds the
        /// last request handled.
        /// </summary>
        private void DoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                var request = (BackgroundRequest)e.Argument;

                var isLastSeriesDownloaded = true;
                while (isLastSeriesDownloaded)
                {
                    var series = request.Series;
                    if (!series.HasValuesDownloaded)
                    {
                        var searchFields = new SearchFields();
                        searchFields.addField(33);
                        var tso = new TimeseriesOptions
                        {
                            SeparateDates = true,
                            interval = new Interval(),
                            fields = searchFields,
                            RecordDataDownload = false
                        };
                        var tsc = new TimeseriesCollection();
                        var tsToLoad = new global::LANBEFEN.Timeseries.Timeseries();
                        tsToLoad.metadata.identifier = new TimeseriesIdentifier { id = series.SeriesId };
                        tsc.add(tsToLoad);
                        var result = _proxy.LoadTimeseries(tsc, tso);

                        var ts = result.getSeriesById(series.SeriesId);
                        // When the server returns no series with that id, the values are left as
                        // they were.
                        if (ts != null)
                            request.Series.Values = ts.data.vector.values;
                    }

                    e.Result = request;
                    if (_backgroundRequest != null && _backgroundRequest.Series != request.Series)
                    {
                        request = _backgroundRequest;
                    }
                    else
                    {
                        isLastSeriesDownloaded = false;
                    }
                }
            }
            catch (Exception exc)
            {
                // A failed download yields a null result, so WorkCompleted shows nothing and the
                // pending request stays set.
                e.Result = null;
                Log.Error("DoWork", exc);
            }
        }

        void WorkCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            if (_backgroundRequest == null)
                return;

            lock (_backgroundRequest)
            {
                try
                {
                    var completedRequest = e.Result as BackgroundRequest;
                    // Results for a series the user has already left are dropped, and the newest request
                    // is started if DoWork missed it.
                    if (completedRequest != null && _backgroundRequest.Series == completedRequest.Series)
                    {
                        // Dispatcher.Invoke blocks until the callback has run on the dispatcher
                        // thread.
                        _dispatcher.Invoke(new DownloadCompleteDelegate(DownloadComplete), completedRequest);
                    }
                    else if (completedRequest != null && !_worker.IsBusy)
                    {
                        _worker.RunWorkerAsync(_backgroundRequest);
                    }
                }
                catch (Exception exc)
                {
                    Log.Error(exc);
                }
            }
        }

        private void DownloadComplete(BackgroundRequest br)
        {
            br.Callback(br.Series, _settings, this);
            // Clearing after the callback makes a later WorkCompleted return at once.
            _backgroundRequest = null;
        }

        /// <summary>
        /// Each call replaces the shared request with a fresh object, so the reference comparisons
        /// in DoWork and WorkCompleted see that the series changed.
        /// </summary>
        private void SetBackgroundRequest(ITimeseriesModel series, Action<ITimeseriesModel, IGraphPreviewSettings, IGraphPreviewHelper> showSeriesCallback)
        {
            _backgroundRequest = new BackgroundRequest();
            lock (_backgroundRequest)
            {
                if (_backgroundRequest == null)
                    _backgroundRequest = new BackgroundRequest();
                _backgroundRequest.Series = series;
                _backgroundRequest.Callback = showSeriesCallback;
            }
        }
        #endregion
    }
}
