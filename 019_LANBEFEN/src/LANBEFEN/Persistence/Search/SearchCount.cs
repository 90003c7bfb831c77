/*
 * Serializable subclass of SearchResult that adds no members of its own.
 */
using System;

#pragma warning disable 1591

namespace LANBEFEN.Persistence.Search
{
    [Serializable()]
    public class SearchCount : SearchResult
    {
        public SearchCount()
        {
        }
    }
}
