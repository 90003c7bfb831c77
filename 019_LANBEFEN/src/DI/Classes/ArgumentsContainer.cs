/*
 * Carries an array of arbitrary call arguments in a form XmlSerializer can handle. Because
 * Arguments is typed object[], the serializer has to be told every concrete type an element may
 * have, and the XmlInclude list on the class does that. Callers build the container from an array
 * and, through the implicit conversion, can pass it back wherever object[] is expected.
 */
namespace DI.Classes
{
    using LANBEFEN.Application;
    using LANBEFEN.BaseClasses;
    using LANBEFEN.BaseClasses.Searching;
    using LANBEFEN.Persistence.Navigation;
    using LANBEFEN.Persistence.Search;
    using LANBEFEN.Timeseries;
    using SIAccess.MisaTro.SecuritiesInsight;
    using System;
    using System.Xml.Serialization;

    /// <summary>
    /// If an element has a runtime type that XmlSerializer has not been told about, serialization
    /// fails, so a new argument type has to be added to this list.
    /// </summary>
    [Serializable, XmlInclude(typeof(SISearchResult)), XmlInclude(typeof(Navigation)), XmlInclude(typeof(SearchCount)), XmlInclude(typeof(SearchWithinResults)), XmlInclude(typeof(TablesExplorerRequest)), XmlInclude(typeof(TablesExplorerResponse)), XmlInclude(typeof(GetCountriesResponse)), XmlInclude(typeof(CountryExplorer)), XmlInclude(typeof(FavoritesRequest)), XmlInclude(typeof(FavoritesResponse)), XmlInclude(typeof(Null)), XmlInclude(typeof(SessionKey)), XmlInclude(typeof(TimeseriesCollection)), XmlInclude(typeof(TimeseriesOptions)), XmlInclude(typeof(CountryExplorer)), XmlInclude(typeof(UserProfile)), XmlInclude(typeof(SIAccess.MisaTro.SecuritiesInsight.Dictionaries)), XmlInclude(typeof(SearchIndex)), XmlInclude(typeof(SISearchResult2)), XmlInclude(typeof(DIDesktopGlobalsData)), XmlInclude(typeof(TimeseriesRequest)), XmlInclude(typeof(TimeseriesResponse)), XmlInclude(typeof(LANBEFEN.BaseClasses.DIClient.CategorySavedSearch)), XmlInclude(typeof(LANBEFEN.BaseClasses.DIClient.CategorySavedSearchID[])), XmlInclude(typeof(LANBEFEN.BaseClasses.DIClient.CategorySavedSearchID)), XmlInclude(typeof(LoginParameters)), XmlInclude(typeof(VisibleNode)), XmlInclude(typeof(VisibleNodes)), XmlInclude(typeof(SIFindCompaniesResult)), XmlInclude(typeof(ClassificationTree)), XmlInclude(typeof(LANBEFEN.Application.Dictionaries)), XmlInclude(typeof(DataGroups)), XmlInclude(typeof(Search))]
    public class ArgumentsContainer
    {
        public object[] Arguments;

        /// <summary>
        /// XmlSerializer needs this parameterless constructor; Arguments stays null.
        /// </summary>
        public ArgumentsContainer()
        {
        }

        public ArgumentsContainer(object[] _Arguments)
        {
            // Keeps the caller's array reference, so later changes to that array show through the
            // container.
            this.Arguments = _Arguments;
        }

        /// <summary>
        /// Returns the held array itself; a null container throws NullReferenceException, and a
        /// container built with no arguments yields null.
        /// </summary>
        public static implicit operator object[](ArgumentsContainer ac)
        {
            return ac.Arguments;
        }
    }
}
