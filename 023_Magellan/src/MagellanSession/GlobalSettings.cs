/*
 * Reads the system settings from the proxy once, in the constructor, and keeps them for the life
 * of the object. The settings are the attribute code to dictionary name map, a true/false lookup,
 * the server series upper bound, the seasonal adjustment list and the history type.
 */
using System.Collections;
using System.Collections.Generic;
using LANBEFEN.Application;
using LANBEFEN.BaseClasses;

namespace Magellan.MagellanSession
{
    public class GlobalSettings : IGlobalSettings
    {
        private Dictionary<UserProfile.SeriesAttributesCodes, string> AttrId2DictNameField;
        private Hashtable TrueFalseDictionaryField;
        private readonly int GetServerSeriesUpperboundField;

        public GlobalSettings(Proxy.IMagellanProxy proxy)
        {
            var info = proxy.GetSystemSettings();
            AttrId2DictNameField = new Dictionary<UserProfile.SeriesAttributesCodes, string>();
            // Dictionary.Add and Hashtable.Add throw on a repeated key, so duplicate keys in the
            // server data make construction fail.
            foreach(IntStringPair pair in info.dbAttr2DictName)
            {
                AttrId2DictNameField.Add((UserProfile.SeriesAttributesCodes)pair.Key, pair.Value);
            }
            TrueFalseDictionaryField = new Hashtable();
            foreach (BoolStringPair pair in info.dbTrueFalseDictionary)
            {
                TrueFalseDictionaryField.Add(pair.Key, pair.Value);
            }
            GetServerSeriesUpperboundField = info.dbMaxSeriesIndexCount;
            SeasonalAdjustmentDictionary = info.dbSeasonalAdjustmentDictionary;
            HistType = info.dbTypeH;
        }

        public string AttrId2DictName(UserProfile.SeriesAttributesCodes attrId)
        {
            // An unknown attribute code gives an empty string instead of an exception.
            if (AttrId2DictNameField.ContainsKey(attrId))
                return AttrId2DictNameField[attrId]; 
            return string.Empty;
        }

        public Hashtable TrueFalseDictionary
        {
            // The internal table itself is returned, so any change a caller makes affects every
            // later reader.
            get { return TrueFalseDictionaryField; }
        }

        public int GetServerSeriesUpperbound
        {
            get { return GetServerSeriesUpperboundField; }
        }

        public IList<IntStringPair> SeasonalAdjustmentDictionary { get; private set; }
        public string HistType { get; private set; }
    }
}
