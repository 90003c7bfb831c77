using Browser.Infrastructure;
using Models;
using Models.Classification;

namespace Services
{
    /// <summary>
    /// The search screen's service: the keyword and the selections of a search model go to the
    /// Magellan search service.
    /// </summary>
    public class SearchService : ISearchService
    {
        private readonly IMagellanSearchService _magellan;

        public SearchService(IMagellanSearchService magellan)
        {
            _magellan = magellan;
        }

        public IResultsModel Search(ISearchModel query)
        {
            return _magellan.Search(query.CollectKeyword(), query.CollectSelections());
        }

        public ulong Count(string collectKeyword, SelectionsModel collectSelections)
        {
            return _magellan.Count(collectKeyword, collectSelections);
        }
    }
}
