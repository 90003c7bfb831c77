/*
 * Groups the calls this code makes through the proxy: searches, classification and dictionary
 * downloads, system settings, visible nodes, timeseries loading and logout. It also exposes the
 * cached-object entries that the cache code reads to find stored files.
 */
using DI.Classes;
using LANBEFEN.BaseClasses;
using LANBEFEN.BaseClasses.DIClient;
using LANBEFEN.BaseClasses.Searching;
using LANBEFEN.Timeseries;
using LANBEFEN.Application;
using LANBEFEN.Persistence.Navigation;
using LANBEFEN.Persistence.Search;

namespace Magellan.Proxy
{
    public interface IMagellanProxy
    {
        CachedObjectInfoCollection cachedObjectInfoCollection { get; }
        SearchResult ExecuteSearch(Search search);
        SearchResultById ExecuteSearchById(Search search, int maxResults);
        SearchResult ExecuteSearchWithinResults(SearchWithinResults request);
        /// <summary>
        /// Returns a classification's binary form, which the cache writes to disk byte for byte.
        /// </summary>
        BinaryFileResponse GetClassificationInfoBinary(ulong classificationId);
        Navigation GetClassificationsInfo(Navigation navigation);
        LANBEFEN.Application.Dictionaries GetDictionaries();
        DIDesktopGlobalsData GetSystemSettings();
        string[] GetVisibleNodes(Navigation nav, ulong target);
        TimeseriesCollection LoadTimeseries(TimeseriesCollection tsc, TimeseriesOptions tso);
        void Logout();
    }
}
