/*
 * Loads lookup data when it is constructed, so creating one runs all the downloads. That data is
 * seven classification trees fetched through the cached retriever, the attribute dictionaries from
 * the proxy, and the true/false and seasonal adjustment tables from global settings. The lookup
 * methods then translate between node IDs, names and DS2K codes within one tree. They return an
 * empty string rather than null for blank input, an unloaded tree or an unknown node.
 */
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using LANBEFEN.Application;
using LANBEFEN.BaseClasses;
using LANBEFEN.Persistence.Navigation;
using Magellan.Cache;
using Magellan.MagellanSession;
using Magellan.Proxy;

namespace Magellan.Dictionaries
{
    public class DictionariesProvider : IDictionariesProvider
    {
        private readonly IGlobalSettings _settings;
        private readonly ICachedClassificationRetriever _retriever;
        private readonly IMagellanProxy _proxy;

        private Classifications _navTrees;
        private LANBEFEN.Application.Dictionaries _attrDictionaries;
        private Hashtable _boolDictionary;
        private IList<IntStringPair> _seasAdjDictionary;

        public DictionariesProvider(IGlobalSettings settings, ICachedClassificationRetriever retriever, IMagellanProxy proxy)
        {
            _settings = settings;
            _retriever = retriever;
            _proxy = proxy;
            LoadDictionaries();
        }

        /// <summary>
        /// The trees are prepared first and the dictionaries after; a classification that comes
        /// back null is skipped, so later lookups against it return an empty string.
        /// </summary>
        private void LoadDictionaries()
        {
            _navTrees = new Classifications();

            PrepareClassification(Navigation.ClassificationName.defaultDimension);
            PrepareClassification(Navigation.ClassificationName.location);
            PrepareClassification(Navigation.ClassificationName.industry);
            PrepareClassification(Navigation.ClassificationName.date);
            PrepareClassification(Navigation.ClassificationName.definition);
            PrepareClassification(Navigation.ClassificationName.category);
            PrepareClassification(Navigation.ClassificationName.series);

            _attrDictionaries = _proxy.GetDictionaries();
            _boolDictionary = _settings.TrueFalseDictionary;
            _seasAdjDictionary = _settings.SeasonalAdjustmentDictionary;
        }

        private void PrepareClassification(Navigation.ClassificationName classificationName)
        {
            Classification classification = _retriever.DownloadClassification(classificationName);
            if (classification == null)
            {
                return;
            }

            // The three property getters run here, during load and before the tree is added, and
            // their values are discarded.
            _ = classification.HDictionary;
            _ = classification.HDictionaryByName;
            _ = classification.HDictionaryByDS2KCode;
            _navTrees.addClassification(classification);
        }

        /// <summary>
        /// The attribute code is first mapped to a dictionary name by the settings, and that name
        /// selects the dictionary.
        /// </summary>
        public Dictionary GetDictionary(UserProfile.SeriesAttributesCodes attributeId)
        {
            string dictName = _settings.AttrId2DictName(attributeId);
            return _attrDictionaries.getDictionary(dictName);
        }

        /// <summary>
        /// The enum value cast to ulong is the classification ID, the same cast the cache uses, so
        /// the trees added at load can be found by name here.
        /// </summary>
        public string NameFromId(Navigation.ClassificationName classificationName, string nodeId)
        {
            string result = "";
            if (string.IsNullOrWhiteSpace(nodeId))
            {
                return result;
            }

            ulong classificationId = (ulong)classificationName;
            Classification cls = _navTrees.getClassificationByID(classificationId);
            if (cls == null)
            {
                return result;
            }
            // The node is looked up by its ID; a null lookup leaves the empty result.
            INode node = (INode)cls.HDictionary[nodeId];
            if (node != null)
            {
                result = node.Name;
            }

            return result;
        }

        /// <summary>
        /// This is the reverse of DS2KCodeFromId and uses the index keyed by DS2K code instead of
        /// by ID.
        /// </summary>
        public string IdFromDS2KCode(Navigation.ClassificationName classificationName, string DS2KCode)
        {
            string result = "";
            if (string.IsNullOrWhiteSpace(DS2KCode))
            {
                return result;
            }

            ulong classificationId = (ulong)classificationName;
            Classification cls = _navTrees.getClassificationByID(classificationId);
            if (cls == null)
            {
                return result;
            }
            // A code that matches no node gives null here and an empty string from the method.
            INode node = (INode)cls.HDictionaryByDS2KCode[DS2KCode];
            if (node != null)
            {
                result = node.ID;
            }

            return result;
        }

        public string DS2KCodeFromId(Navigation.ClassificationName classificationName, string nodeId)
        {
            string result = "";
            if (string.IsNullOrWhiteSpace(nodeId))
            {
                return result;
            }

            ulong classificationId = (ulong)classificationName;
            Classification cls = _navTrees.getClassificationByID(classificationId);
            if (cls == null)
            {
                return result;
            }
            // The same ID index as NameFromId, but it returns the node's DS2K code instead of its
            // name.
            INode node = (INode)cls.HDictionary[nodeId];
            if (node != null)
            {
                result = node.DS2KCode;
            }

            return result;
        }

        public string GetSeasonalAdjustment(int id)
        {
            // With no pair for the id, FirstOrDefault gives null, and the coalescing below turns
            // that into an empty string; an id of 5 that is absent from the list returns "".
            var pair = (from i in _seasAdjDictionary where i.Key == id select i.Value).FirstOrDefault();
            return pair ?? string.Empty;
        }

        /// <summary>
        /// Returns the table held from settings itself, not a copy.
        /// </summary>
        public Hashtable GetBooleanNames()
        {
            return _boolDictionary;
        }
    }
}
