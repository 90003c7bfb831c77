/*
 * Builds server search requests from a keyword and the current selections, runs them through the
 * proxy, and turns the answers into a results model, a count or a set of timeseries IDs. Search
 * and Count share PrepareSearch, which fixes the keyword matching options, converts selections
 * through the converter and asks for a fixed list of attribute columns. Count only switches on
 * counting. SearchInResults works on an existing list of IDs instead of selections.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Linq;
using Browser.Infrastructure;
using static LANBEFEN.Application.UserProfile;
using LANBEFEN.BaseClasses;
using LANBEFEN.BaseClasses.Searching;
using LANBEFEN.Persistence.Search;
using Magellan.Proxy;
using Models;
using Models.Classification;
using Magellan.Searching;

namespace Magellan
{
    /// <summary>
    /// In this class magellan specific logic resides.
    /// </summary>
    public class MagellanSearchService : IMagellanSearchService
    {
        private readonly IMagellanProxy _magellanProxy;
        private readonly IConverter _converter;
        private readonly IResultsModelFactory _resultsModelFactory;
        
        /// <summary>
        /// PrepareSearch sends these four option names as the keyword options of every search it
        /// builds.
        /// </summary>
        private const string SContains = "contains";
        private const string SSynonym = "synonym";
        private const string SFuzzy = "fuzzy";
        private const string SStem = "stem";

        //constructor
        public MagellanSearchService(IMagellanProxy magellanProxy, IConverter converter, IResultsModelFactory resultsModelFactory)
        {
            _magellanProxy = magellanProxy;
            _converter = converter;
            _resultsModelFactory = resultsModelFactory;
        }

        /// <summary>
        /// The order of this list is the order in which fields are added to each search request; a
        /// new list is built on every call.
        /// </summary>
        private static IEnumerable<SeriesAttributesCodes> GetAttributesForColumns()
        {
            return new List<SeriesAttributesCodes>
                       {
                           SeriesAttributesCodes.TimeseriesCommonId,
                           SeriesAttributesCodes.TimeseriesId,
                           SeriesAttributesCodes.SeriesCurrency,
                           SeriesAttributesCodes.TimeseriesNameLevel1,
                           SeriesAttributesCodes.TimeseriesNameLevel2,
                           SeriesAttributesCodes.TimeseriesNameLevel3,
                           SeriesAttributesCodes.TimeseriesNameLevel4,
                           SeriesAttributesCodes.TimeseriesNameLevel5,
                           SeriesAttributesCodes.TimeseriesNameLevel6,
                           SeriesAttributesCodes.TimeseriesNameLevel7,
                           SeriesAttributesCodes.TimeseriesNameLevel8,
                           SeriesAttributesCodes.TimeseriesNameLevel9,
                           SeriesAttributesCodes.TimeseriesNameLevel10,
                           SeriesAttributesCodes.TimeseriesNameLevel11,
                           SeriesAttributesCodes.TimeseriesNameLevel12,
                           SeriesAttributesCodes.ClassifyGeography,
                           SeriesAttributesCodes.ClassifyIndustry,
                           SeriesAttributesCodes.Category,
                           SeriesAttributesCodes.ClassifySource,
                           SeriesAttributesCodes.ClassifyFrequency,
                           SeriesAttributesCodes.LastUpdated,
                           SeriesAttributesCodes.EdgStart,
                           SeriesAttributesCodes.EdgEnd,
                           SeriesAttributesCodes.AscendStart,
                           SeriesAttributesCodes.AscendEnd,
                       };

        }

        public IResultsModel Search(string keyword, SelectionsModel selections)
        {
            Search search = PrepareSearch(keyword, selections);

            // The proxy's result is cast to SearchIndex; a result of a different type throws
            // InvalidCastException.
            SearchIndex result = (SearchIndex)_magellanProxy.ExecuteSearch(search);
            return _resultsModelFactory.Create(result);
        }

        /// <summary>
        /// Sums NodeIds.Count over all selections; with zero IDs and a null keyword it returns 0
        /// without calling the server. An empty keyword string still goes to the server, and a
        /// selection whose NodeIds is null makes the sum throw.
        /// </summary>
        public ulong Count(string keyword, SelectionsModel selections)
        {
            //if we don't have any keyword or selections then return 0
            if (selections.Selections.Aggregate(0L, (current, selectionsModel) => current + selectionsModel.NodeIds.Count) == 0L && keyword == null)
            {
                return 0;
            }

            Search search = PrepareSearch(keyword, selections);
            // Same request as Search, but with counting switched on; only the count of the answer
            // is read.
            search.metadata.counts = true;

            ulong result = (ulong) _magellanProxy.ExecuteSearch(search).count;

            return result;
        }
        
        #region private methods
        private Search PrepareSearch(string keyword, SelectionsModel selections)
        {
            // metadata = { ... } is a nested initializer: it sets properties on the metadata
            // object the Search already holds rather than creating a new one.
            Search search = new Search { metadata = { keywords = keyword, advanced = false } };

            search.metadata.KeywordOptions = new ArrayList
                                                 {
                                                     SContains,
                                                     SFuzzy, 
                                                     SSynonym, 
                                                     SStem,
                                                 };


            //apply selections
            foreach (LANBEFEN.Persistence.Navigation.Classification classification in _converter.ConvertSelectionsModelToNavigation(selections).classifications.classifications.Cast<LANBEFEN.Persistence.Navigation.Classification>().Where(c => c.selection != null))
            {
                // The converter has already dropped empty selections and translated frequency
                // codes; classifications with a null selection are filtered out before reaching
                // the query.
                search.query.addSelection(classification.selection);
            }

            foreach (var field in GetAttributesForColumns())
            {
                // Fields are identified by the integer value of each SeriesAttributesCodes member.
                search.fields.addField((int)field);

            }


            return search;
        }
        #endregion

        public SortedSet<ulong> SearchInResults(ArrayList ids, string keywords)
        {
            var searchInResults = new SearchWithinResults();
            {
                // All four matching options are enabled, the same set PrepareSearch uses for
                // keyword searches.
                searchInResults.contains = true;
                searchInResults.fuzzy = true;
                searchInResults.stem = true;
                searchInResults.synonyms = true;
                searchInResults.keywords = keywords;
                searchInResults.timeseriesIds = ids;
            }

            var res = _magellanProxy.ExecuteSearchWithinResults(searchInResults);

            // Returned IDs are gathered into a SortedSet, so duplicates collapse and the order is
            // ascending by ID, not by rank.
            return IdsToList(res.list);
        }

        protected SortedSet<ulong> IdsToList(ArrayList ids)
        {
            var resultsIds = new SortedSet<ulong>();
            // Each list element must be a RankedTimeseriesId; anything else fails the cast in the
            // foreach.
            foreach (RankedTimeseriesId id in ids)
            {
                resultsIds.Add(id.id);
            }

            return resultsIds;
        }
    }
}
