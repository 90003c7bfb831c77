/*
 * Read-only session settings: a series upper bound, attribute code to dictionary name mapping,
 * true/false and seasonal adjustment tables, and a history type.
 */
using System.Collections;
using System.Collections.Generic;
using LANBEFEN.Application;
using LANBEFEN.BaseClasses;

namespace Magellan.MagellanSession
{
    public interface IGlobalSettings
    {
        int GetServerSeriesUpperbound { get; }
        string AttrId2DictName(UserProfile.SeriesAttributesCodes attrId);
        Hashtable TrueFalseDictionary { get; }
        IList<IntStringPair> SeasonalAdjustmentDictionary { get; }
        string HistType { get; }
    }
}
