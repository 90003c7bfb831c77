/*
 * Extends WorkspaceInterface with an abstract search returning matching ids, capped at maxResults,
 * instead of full series.
 */
using LANBEFEN.BaseClasses.Searching;
using LANBEFEN.Persistence.Search;

namespace DI.Classes
{
    public abstract class WorkspaceInterface2012 : WorkspaceInterface
    {
        [Serialization(EnumSerializationType.Binary)]
        public abstract SearchResultById ExecuteSearchById(LANBEFEN.BaseClasses.Searching.Search search, int maxResults);
    }
}
