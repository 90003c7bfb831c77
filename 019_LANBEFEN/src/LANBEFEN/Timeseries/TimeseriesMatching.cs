/*
 * Finds, among a collection of time series, the one that matches a given identifier, by trying a
 * series-id map and then six string-keyed maps in a fixed order. Each string map derives from
 * DictionaryBase, which is bound to the shared TimeseriesCollection and builds its Dictionary from
 * it on first lookup; until then its Add and Remove do nothing, because the later build reads the
 * collection. TimeseriesMatcher keeps the collection and all maps in step: add puts a series into
 * the collection before the maps, and remove and replace take it out of both. getMatchingSeries
 * changes the identifier it is given during the search and restores it before returning.
 */
using System.Collections.Generic;

namespace LANBEFEN.Timeseries
{
    /// <summary>
    /// Base for the string-keyed maps: subclasses supply Key, which joins identifier parts with no
    /// separator, and IsValid, which says whether those parts are present; identifiers failing
    /// IsValid are never stored or looked up.
    /// </summary>
    abstract class DictionaryBase
    {
        private TimeseriesCollection m_collection;

        private Dictionary<string, Timeseries> m_dictionary;
        /// <summary>
        /// Built on first access by running Add over every series in the collection; Add is the
        /// only code that fills the map, so it reflects the collection as it stood then, plus later
        /// Add and Remove calls.
        /// </summary>
        private Dictionary<string, Timeseries> dictionary
        {
            get
            {
                if (m_dictionary == null)
                {
                    m_dictionary = new Dictionary<string, Timeseries>(m_collection.series.Capacity);
                    foreach (Timeseries series in m_collection)
                    {
                        this.Add(series);
                    }
                }
                return m_dictionary;
            }
        }

        public DictionaryBase(TimeseriesCollection collection)
        {
            m_collection = collection;
        }

        public abstract string Key(TimeseriesIdentifier identifier);
        public abstract bool IsValid(TimeseriesIdentifier identifier);

        /// <summary>
        /// Does nothing while the map is unbuilt, since the lazy build will read the series from
        /// the collection. A key seen a second time is removed instead of overwritten: adding A,
        /// then B with the same key, leaves no entry, so that key matches neither; a third series
        /// with that key would be stored again.
        /// </summary>
        public void Add(Timeseries series)
        {
            if (m_dictionary != null && IsValid(series.metadata.identifier))
            {
                string key = Key(series.metadata.identifier);
                if (m_dictionary.ContainsKey(key))
                {
                    m_dictionary.Remove(key);
                }
                else
                {
                    m_dictionary.Add(Key(series.metadata.identifier), series);
                }
            }
        }
        /// <summary>
        /// Builds the map first if needed; an absent key gives null rather than an exception.
        /// </summary>
        public Timeseries GetValue(string key)
        {
            if (dictionary.ContainsKey(key))
            {
                return dictionary[key];
            }
            
            return null;
        }
        /// <summary>
        /// Returns null without touching the map when the identifier lacks the parts Key needs, so
        /// Key never reads a null member.
        /// </summary>
        public Timeseries GetSeries(TimeseriesIdentifier identifier)
        {
            if (IsValid(identifier))
            {
                return GetValue(Key(identifier));
            }
            else
            {
                return null;
            }
        }
        /// <summary>
        /// Removes by key, so whichever series currently holds that key is dropped; like Add, it
        /// does nothing before the map is built.
        /// </summary>
        public void Remove(Timeseries series)
        {
            if (m_dictionary != null && IsValid(series.metadata.identifier))
            {
                m_dictionary.Remove(Key(series.metadata.identifier));
            }
        }
    }
    /// <summary>
    /// this one will keep track of associations between a ZALVINOR mnemonic with frequency and a series.
    /// </summary>
    class DictionaryByZALVINOR : DictionaryBase, ISeriesDictionary
    {
        public DictionaryByZALVINOR(TimeseriesCollection collection)
            : base(collection)
        { }
        
        /// <summary>
        /// Mnemonic, type id and frequency code joined directly; e.g. mnemonic "ABC" with type id
        /// "0000" makes the key start "ABC0000".
        /// </summary>
        public override string Key(TimeseriesIdentifier identifier)
        {
            return identifier.zalvinor.Mnemonic + identifier.typeId + identifier.zalvinor.Frequency.code;
        }

        /// <summary>
        /// Requires a type id, a mnemonic and a frequency whose frequencyCode is nonzero.
        /// </summary>
        public override bool IsValid(TimeseriesIdentifier identifier)
        {
            if (   identifier == null
                || identifier.typeId == null || identifier.typeId.Length == 0 
                || identifier.zalvinor == null || identifier.zalvinor.Mnemonic == null || identifier.zalvinor.Mnemonic.Length == 0
                || identifier.zalvinor.Frequency == null || identifier.zalvinor.Frequency.frequencyCode == 0)
            {
                return false;
            }
            else
            {
                return true;
            }
        }
    }
    /// <summary>
    /// this one will keep track of associations between a ZALVINOR Mnemonic and a series
    /// </summary>
    class DictionaryByZALVINORMnemonic : DictionaryBase, ISeriesDictionary
    {
        public DictionaryByZALVINORMnemonic(TimeseriesCollection collection)
            : base(collection)
        { }

        /// <summary>
        /// The ZALVINOR key without frequency: "ABC" and "0000" give "ABC0000", so series that
        /// differ only in frequency share one key here.
        /// </summary>
        public override string Key(TimeseriesIdentifier identifier)
        {
            return identifier.zalvinor.Mnemonic + identifier.typeId;
        }

        public override bool IsValid(TimeseriesIdentifier identifier)
        {
            if (   identifier == null
                || identifier.typeId == null || identifier.typeId.Length == 0 
                || identifier.zalvinor == null || identifier.zalvinor.Mnemonic == null || identifier.zalvinor.Mnemonic.Length == 0)
            {
                return false;
            }
            else
            {
                return true;
            }
        }
    }
    /// <summary>
    /// this one will keep track of associations between a GALTAVEX Mnemonic with frequency and a series
    /// </summary>
    class DictionaryByGALTAVEX : DictionaryBase, ISeriesDictionary
    {
        public DictionaryByGALTAVEX(TimeseriesCollection collection)
            : base(collection)
        { }

        public override string Key(TimeseriesIdentifier identifier)
        {
            // Order here is mnemonic, frequency code, then type id, unlike the ZALVINOR key.
            return identifier.galtavex.mnemonic + identifier.galtavex.frequency.code + identifier.typeId;
        }

        /// <summary>
        /// Requires a type id, a mnemonic and a frequency whose frequencyCode is nonzero.
        /// </summary>
        public override bool IsValid(TimeseriesIdentifier identifier)
        {
            if (   identifier == null 
                || identifier.typeId == null || identifier.typeId.Length == 0 
                || identifier.galtavex == null || identifier.galtavex.frequency == null 
                || identifier.galtavex.frequency.frequencyCode == 0 
                || identifier.galtavex.mnemonic == null || identifier.galtavex.mnemonic.Length == 0)
            {
                return false;
            }
            else
            {
                return true;
            }
        }
    }
    /// <summary>
    /// this one will keep track of associations between a GALTAVEX Mnemonic without frequency and a series
    /// </summary>
    class DictionaryByGALTAVEXMinusFreq : DictionaryBase, ISeriesDictionary
    {
        public DictionaryByGALTAVEXMinusFreq(TimeseriesCollection collection)
            : base(collection)
        { }

        /// <summary>
        /// Mnemonic then type id; frequency is left out, so one entry covers a mnemonic at any
        /// frequency.
        /// </summary>
        public override string Key(TimeseriesIdentifier identifier)
        {
            return identifier.galtavex.mnemonic + identifier.typeId;
        }

        public override bool IsValid(TimeseriesIdentifier identifier)
        {
            if (   identifier == null 
                || identifier.typeId == null || identifier.typeId.Length == 0 
                || identifier.galtavex == null || identifier.galtavex.mnemonic == null 
                || identifier.galtavex.mnemonic.Length == 0)
            {
                return false;
            }
            else
            {
                return true;
            }
        }
    }
    /// <summary>
    /// this one will keep track of associations between a BELROBEX Mnemonic and a series
    /// </summary>
    class DictionaryByBELROBEX : DictionaryBase, ISeriesDictionary
    {
        public DictionaryByBELROBEX(TimeseriesCollection collection)
            : base(collection)
        { }

        public override string Key(TimeseriesIdentifier identifier)
        {
            return identifier.belrobex.mnemonic + identifier.typeId;
        }

        public override bool IsValid(TimeseriesIdentifier identifier)
        {
            if (   identifier == null 
                || identifier.typeId == null || identifier.typeId.Length == 0 
                || identifier.belrobex == null || identifier.belrobex.mnemonic == null 
                || identifier.belrobex.mnemonic.Length == 0)
            {
                return false;
            }
            else
            {
                return true;
            }
        }
    }
    /// <summary>
    /// this one will keep track of associations between a local storage name and library and a series
    /// </summary>
    class DictionaryByLocal : DictionaryBase, ISeriesDictionary
    {
        public DictionaryByLocal(TimeseriesCollection collection)
            : base(collection)
        { }

        /// <summary>
        /// Storage name then library, with no separator and no type id, so the "0000" default in
        /// getMatchingSeries has no effect on this map.
        /// </summary>
        public override string Key(TimeseriesIdentifier identifier)
        {
            return identifier.localStorageName + identifier.localStorageLibrary;
        }

        public override bool IsValid(TimeseriesIdentifier identifier)
        {
            if (   identifier == null 
                || identifier.localStorageName == null || identifier.localStorageName.Length == 0 
                || identifier.localStorageLibrary == null || identifier.localStorageLibrary.Length == 0)
            {
                return false;
            }
            else
            {
                return true;
            }
        }
    }


    /// <summary>
    /// This will use the series id, the ZALVINOR, GALTAVEX and BELROBEX mnemonics and the local storage name to do its matching.
    /// </summary>
    public class TimeseriesMatcher
    {
        /// <summary>
        /// The shared collection that every map below is built from, so it must hold exactly the
        /// series the maps are expected to find.
        /// </summary>
        private TimeseriesCollection m_tsCollection;

        /// <summary>
        /// Keyed by the numeric series id; built lazily like the string maps, and only ids above
        /// zero are stored.
        /// </summary>
        private Dictionary<ulong, Timeseries> m_seriesBySeriesID;
        private DictionaryByZALVINOR                 m_ByZALVINOR;
        private DictionaryByZALVINORMnemonic         m_ByZALVINORMnemonic;
        private DictionaryByGALTAVEX                 m_ByGALTAVEX;
        private DictionaryByGALTAVEXMinusFreq        m_ByGALTAVEXMinusFreq;
        private DictionaryByBELROBEX                m_ByBELROBEX;
        private DictionaryByLocal               m_ByLocal;

        private Dictionary<ulong, Timeseries> BySeriesID    
        {
            get
            {
                if (m_seriesBySeriesID == null)
                {
                    m_seriesBySeriesID = new Dictionary<ulong, Timeseries>(m_tsCollection.series.Capacity);
                    foreach(Timeseries series in m_tsCollection)
                    {
                        BySeriesID_Add(series);
                    }
                }
                return m_seriesBySeriesID;
            }
        }
        private bool BySeriesID_IsValid(TimeseriesIdentifier identifier)
        {
            if (identifier == null || identifier.id <= 0)
            {
                return false;
            }
            else
            {
                return true;
            }
        }
        /// <summary>
        /// Same duplicate rule as DictionaryBase.Add: a repeated id removes the entry instead of
        /// replacing it.
        /// </summary>
        private void BySeriesID_Add(Timeseries series)
        {
            if (m_seriesBySeriesID != null && BySeriesID_IsValid(series.metadata.identifier))
            {
                if (m_seriesBySeriesID.ContainsKey(series.metadata.identifier.id))
                {
                    m_seriesBySeriesID.Remove(series.metadata.identifier.id);
                }
                else
                {
                    m_seriesBySeriesID.Add(series.metadata.identifier.id, series);
                }
            }
        }

        public TimeseriesMatcher() : this(new TimeseriesCollection())
        {
        }

        /// <summary>
        /// Only presizes the list; the maps created by the chained constructor stay unbuilt until
        /// the first lookup.
        /// </summary>
        public TimeseriesMatcher(int capacity) : this()
        {
            m_tsCollection.series.Capacity = capacity;
        }

        public TimeseriesMatcher(Timeseries [] tsCollection) : this(tsCollection.Length)
        {
            foreach (Timeseries series in tsCollection)
            {
                m_tsCollection.add(series);
            }
        }

        /// <summary>
        /// Presizes from the list's Capacity, not its Count, then adds each series to the
        /// collection only; the still-unbuilt maps pick these up on first lookup.
        /// </summary>
        public TimeseriesMatcher(List<Timeseries> tsCollection) : this(tsCollection.Capacity)
        {
            foreach (Timeseries series in tsCollection)
            {
                m_tsCollection.add(series);
            }
        }

        /// <summary>
        /// Every other constructor ends here. The six key maps are bound to tsCollection and fill
        /// from it on first lookup.
        /// </summary>
        public TimeseriesMatcher(TimeseriesCollection tsCollection)
        {
            m_tsCollection = tsCollection;

            m_ByZALVINOR               = new DictionaryByZALVINOR(m_tsCollection);
            m_ByZALVINORMnemonic       = new DictionaryByZALVINORMnemonic(m_tsCollection);
            m_ByGALTAVEX               = new DictionaryByGALTAVEX(m_tsCollection);
            m_ByGALTAVEXMinusFreq      = new DictionaryByGALTAVEXMinusFreq(m_tsCollection);
            m_ByBELROBEX              = new DictionaryByBELROBEX(m_tsCollection);
            m_ByLocal             = new DictionaryByLocal(m_tsCollection);
        }

        /// <summary>
        /// Tries maps from most to least specific: series id, ZALVINOR with frequency, ZALVINOR
        /// mnemonic, GALTAVEX with and without frequency, BELROBEX, then local storage. The first
        /// non-null result wins and the remaining lookups are skipped.
        /// </summary>
        public Timeseries getMatchingSeries(TimeseriesIdentifier identifier)
        {
            Timeseries matchingSeries       = null;

            GALTAVEXIdentifier savedGALTAVEX          = null;
            BELROBEXIdentifier savedBELROBEX        = null;
            bool galtavexReplaced = false;
            bool belrobexReplaced = false;

            // A null or empty type id is replaced by "0000" so that the type-keyed maps' IsValid
            // passes; the original value is put back at the end.
            string origTypeId = identifier.typeId;
            if (identifier.typeId == null || identifier.typeId.Length == 0)
            {
                identifier.typeId = "0000";
            }
            //an identifier with a series id is looked up by that id first
            if (identifier.id > 0 && BySeriesID.ContainsKey(identifier.id))
            {
                matchingSeries = BySeriesID[identifier.id];
            }

            if (matchingSeries == null)
                matchingSeries = m_ByZALVINOR.GetSeries(identifier);
            if (matchingSeries == null)
                matchingSeries = m_ByZALVINORMnemonic.GetSeries(identifier);
            if (matchingSeries == null)
            {
                // When ZALVINOR lookups fail, the ZALVINOR mnemonic and frequency stand in for empty GALTAVEX and
                // BELROBEX mnemonics so those maps get a chance to match. A null identifier.galtavex or
                // identifier.belrobex is treated as empty.
                if (identifier != null && identifier.zalvinor != null && identifier.zalvinor.Mnemonic != null && identifier.zalvinor.Mnemonic.Length > 0)
                {
                    if (identifier.galtavex == null || identifier.galtavex.mnemonic == null || identifier.galtavex.mnemonic.Length == 0)
                    {
                        galtavexReplaced = true;
                        savedGALTAVEX = identifier.galtavex;
                        identifier.galtavex = new GALTAVEXIdentifier();
                        identifier.galtavex.mnemonic = identifier.zalvinor.Mnemonic;
                        identifier.galtavex.frequency = identifier.zalvinor.Frequency;
                    }
                    if (identifier.belrobex == null || identifier.belrobex.mnemonic == null || identifier.belrobex.mnemonic.Length == 0)
                    {
                        belrobexReplaced = true;
                        savedBELROBEX = identifier.belrobex;
                        identifier.belrobex = new BELROBEXIdentifier();
                        identifier.belrobex.mnemonic = identifier.zalvinor.Mnemonic;
                    }
                }
            }

            if (matchingSeries == null)
                matchingSeries = m_ByGALTAVEX.GetSeries(identifier);
            if (matchingSeries == null)
                matchingSeries = m_ByGALTAVEXMinusFreq.GetSeries(identifier);
            if (matchingSeries == null)
                matchingSeries = m_ByBELROBEX.GetSeries(identifier);
            if (matchingSeries == null)
                matchingSeries = m_ByLocal.GetSeries(identifier);

            // Restores only what was replaced; GALTAVEX and BELROBEX fields that were already set were
            // never touched.
            if (galtavexReplaced)
                identifier.galtavex = savedGALTAVEX;
            if (belrobexReplaced)
                identifier.belrobex = savedBELROBEX;
            // Puts the caller's type id back, so the "0000" default never leaks out.
            identifier.typeId = origTypeId;

            return matchingSeries;
        }

        private void addToDictionaries(Timeseries series)
        {
            BySeriesID_Add(series);
            m_ByZALVINOR.Add(series);
            m_ByZALVINORMnemonic.Add(series);
            m_ByGALTAVEX.Add(series);
            m_ByGALTAVEXMinusFreq.Add(series);
            m_ByBELROBEX.Add(series);
            m_ByLocal.Add(series);
        }
        /// <summary>
        /// Collection first, then maps: a built map takes the series at once, and an unbuilt one
        /// reads it from the collection on first lookup.
        /// </summary>
        public void add(Timeseries series)
        {
            m_tsCollection.add(series);
            addToDictionaries(series);
        }

        public int count()
        {
            return m_tsCollection.series.Count;
        }

        public TimeseriesCollection getTimeseriesCollection()
        {
            return m_tsCollection;
        }

        /// <summary>
        /// If getSeries returns null for the index, nothing is removed.
        /// </summary>
        public void remove(int index)
        {

            Timeseries series = m_tsCollection.getSeries(index);
            if (series != null)
            {
                m_tsCollection.remove(index);
                removeFromDictionaries(series);
            }
        }
        /// <summary>
        /// The series-id map is cleared by id without the validity check used on adding; the string
        /// maps skip identifiers that fail IsValid.
        /// </summary>
        private void removeFromDictionaries(Timeseries series)
        {
            if (m_seriesBySeriesID != null)
            {
                m_seriesBySeriesID.Remove(series.metadata.identifier.id);
            }
            m_ByZALVINOR.Remove(series);
            m_ByZALVINORMnemonic.Remove(series);
            m_ByGALTAVEX.Remove(series);
            m_ByGALTAVEXMinusFreq.Remove(series);
            m_ByBELROBEX.Remove(series);
            m_ByLocal.Remove(series);
        }

        /// <summary>
        /// this function will replace the contents of the series that matches the <see cref="TimeseriesIdentifier"/> of series.
        /// If a match is not found then series will be added.
        /// </summary>
        /// <param name="series"></param>
        public void replace(Timeseries series)
        {
            // The matched object is kept and refilled: it leaves the collection and every map
            // under its old keys, takes the new metadata and data, and is added back, so it is
            // indexed under the new keys and references to it held elsewhere see the new contents.
            // The removal must come before the metadata swap, or Remove would compute keys from
            // the new identifier and leave the old entries behind. With no match, series itself is
            // added.
            Timeseries matchingSeries = getMatchingSeries(series.metadata.identifier);
            if (matchingSeries != null)
            {
                //remove and replace with new one
                m_tsCollection.remove(matchingSeries);
                removeFromDictionaries(matchingSeries);

                matchingSeries.metadata = series.metadata;
                matchingSeries.data     = series.data;
                
                add(matchingSeries);
            }
            else
            {
                add(series);
            }
        }
    }
}
