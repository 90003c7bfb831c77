/*
 * Contract with a single operation that runs a count for a search query.
 */
using System.Timers;
using log4net;
using Microsoft.Practices.Unity;
using Models;

namespace keyword_search_new.ViewModels
{
    public interface IAsyncCount
    {
        void Count(ISearchModel query);
    }
}
