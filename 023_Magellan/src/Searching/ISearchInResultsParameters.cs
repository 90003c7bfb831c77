/*
 * Holds the series IDs and keyword for searching within earlier results.
 */
using System.Collections;

namespace Magellan.Searching
{
    public interface ISearchInResultsParameters
    {
        ArrayList SeriesIDs { get; }
        string Keyword { get; }
    }
}
