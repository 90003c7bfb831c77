using System;
using System.Reflection;
using System.Threading;
using Browser.Infrastructure;
using log4net;
using Models;
using Timer = System.Timers.Timer;

namespace keyword_search_new.ViewModels
{
    /// <summary>
    /// Counts the results of a search model on the server once the user has paused typing or
    /// ticking. A count of 0 is reported as ulong.MaxValue - 1 ("no results"); a count that a newer
    /// request has overtaken is dropped, so the model stays pending (ulong.MaxValue) for the newer one.
    /// </summary>
    public class AsyncCount : IAsyncCount
    {
        private const double DelayMilliseconds = 400;
        private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        private readonly ISearchService _searchService;
        private readonly SynchronizationContext _uiContext;
        private readonly Timer _timer;
        private readonly object _lock = new object();
        private ISearchModel _query;
        private int _request;

        public AsyncCount(ISearchService searchService)
        {
            _searchService = searchService;
            // Built on the UI thread with the view model, so the count is set back there.
            _uiContext = SynchronizationContext.Current;
            _timer = new Timer(DelayMilliseconds) { AutoReset = false };
            _timer.Elapsed += (s, e) => CountNow();
        }

        public void Count(ISearchModel query)
        {
            lock (_lock)
            {
                _query = query;
                _request++;
                _timer.Stop();
                _timer.Start();
            }
        }

        private void CountNow()
        {
            ISearchModel query;
            int request;
            lock (_lock)
            {
                query = _query;
                request = _request;
            }

            try
            {
                var count = _searchService.Count(query.CollectKeyword(), query.CollectSelections());
                var value = count == 0 ? ulong.MaxValue - 1 : count;
                SendOrPostCallback setCount = o =>
                {
                    lock (_lock)
                    {
                        if (request != _request)
                            return;
                    }
                    query.Count = value;
                };
                if (_uiContext != null)
                    _uiContext.Post(setCount, null);
                else
                    setCount(null);
            }
            catch (Exception ex)
            {
                Log.Error("Counting the search results failed.", ex);
            }
        }
    }
}
