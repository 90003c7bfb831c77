/*
 * Lookups over loaded reference data: attribute dictionaries, name and DS2K code translation for
 * classification nodes, seasonal adjustment labels, and true/false names.
 */
using System.Collections;
using LANBEFEN.Application;
using LANBEFEN.Persistence.Navigation;

namespace Magellan.Dictionaries
{
    public interface IDictionariesProvider
    {
        Dictionary GetDictionary(UserProfile.SeriesAttributesCodes attributeId);
        string NameFromId(Navigation.ClassificationName classificationName, string nodeId);
        string DS2KCodeFromId(Navigation.ClassificationName classificationName, string nodeId);
        string IdFromDS2KCode(Navigation.ClassificationName classificationName, string DS2KCode);
        string GetSeasonalAdjustment(int id);
        Hashtable GetBooleanNames();
    }
}
