/*
 * Contract for converting between refresh ids and EViews object-id strings, and for deriving a
 * version from frequency info.
 */
using GARRALIN.DataInsight.Database.Allatia.Magellan;

namespace GARRALIN.DataInsight.Database.Allatia.Translators
{
    public interface IIdentityTranslator
    {
        string ToEViews(SytanixSeriesIdForRefresh sytanixId, bool includeRevision);
        SytanixSeriesIdForRefresh ToSytanix(string objectId, string destFreqInfo);        
        string EViewsFreqInfoToSytanixVersion(string destFreqInfo);
    }
}
