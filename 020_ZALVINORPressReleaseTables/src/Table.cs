/*
 * Describes one press-release table: its names, its labels, the versions and frequencies it comes
 * in, footnote data keyed by version id, and mnemonic data keyed by a version/frequency pair. The
 * two Hashtables are hidden from XML serialization and written instead as arrays of key/value pair
 * objects. The _wcf_ properties copy each collection to and from typed generic collections.
 * TableVersion, TableFrequency and VersionFrequency are small records stored in those collections,
 * and TableName carries a table's naming fields without its content.
 */
using System;
using System.Xml.Serialization;
using System.Collections;
using System.Collections.Generic;

namespace ZALVINOR.PressReleaseTables
{
   [Serializable()]
   public class TableVersion
   {
      public string name;
      public int id;

      public TableVersion(string name, int id)
      {
         this.name = name;
         this.id = id;
      }

      public TableVersion()
      {
      }
   }

   [Serializable()]
   public class TableFrequency
   {
      public string name;
      public int id;

      public TableFrequency(string name, int id)
      {
         this.name = name;
         this.id = id;
      }

      public TableFrequency()
      {
      }
   }

   [Serializable()]
   public class VersionFrequency
   {
      public int version_id;
      public int frequency_id;

      public VersionFrequency(int version_id, int frequency_id)
      {
         this.version_id = version_id;
         this.frequency_id = frequency_id;
      }

      public VersionFrequency()
      {
      }

      /// <summary>
      /// Hashes the text of both ids joined by a space. For example, (3, 12) hashes "3 12" and (31,
      /// 2) hashes "31 2", so the separator keeps such pairs from producing the same string.
      /// Together with Equals, this lets a newly built key find an existing Hashtable entry.
      /// </summary>
      public override int GetHashCode()
      {
         string sum = this.version_id.ToString() + " " + this.frequency_id.ToString();
         return sum.GetHashCode();
      }

      /// <summary>
      /// True only for another VersionFrequency with the same version and frequency ids; null or
      /// any other type gives false.
      /// </summary>
      public override bool Equals(object obj)
      {
         bool result = false;
         if (obj is VersionFrequency)
         {
            VersionFrequency other = (VersionFrequency)obj;
            if (this.frequency_id == other.frequency_id && this.version_id == other.version_id)
            {
               result = true;
            }
         }
         return result;
      }
   }


   /// <summary>
   /// Labels, Versions and Frequencies are untyped ArrayLists, so the XmlInclude attributes tell
   /// the XML serializer which element types it may meet in them.
   /// </summary>
   [Serializable()]
   [XmlInclude(typeof(Label))]
   [XmlInclude(typeof(TableVersion))]
   [XmlInclude(typeof(TableFrequency))]
   [XmlInclude(typeof(LabelMnemonicAssociation))]
   public class Table
   {
      private int m_DefaultVersion;
      private int m_DefaultFrequency;
      private bool m_Visible;
      private string m_TableName;
      private string m_FullName;
      private string m_ShortName;
      private string m_InternalName;
      private int m_Id;
      private ArrayList m_Labels;
      private ArrayList m_Versions;
      private ArrayList m_Frequencies;
      private Hashtable m_Footnotes;
      private Hashtable m_Mnemonics;
      private bool isPromoted;

      /// <summary>
      /// Both constructors call this, so every collection starts empty rather than null.
      /// m_ProjectId is reset to an empty string here as well as in its field initializer.
      /// </summary>
      private void default_initialization()
      {
         m_DefaultVersion = 0;
         m_DefaultFrequency = 0;
         m_Visible = false;
         m_TableName = null;
         m_FullName = null;
         m_ShortName = null;
         m_InternalName = null;
         m_Id = 0;
         m_ProjectId = string.Empty;
         m_Labels = new ArrayList();
         m_Versions = new ArrayList();
         m_Frequencies = new ArrayList();
         m_Footnotes = new Hashtable();
         m_Mnemonics = new Hashtable();
         isPromoted = false;
      }

      private string m_ProjectId = string.Empty;

      public Table()
      {
         default_initialization();
      }

      /// <summary>
      /// Sets only the project id, id and table name. Everything else keeps the defaults from
      /// default_initialization, including Visible false and a default version and frequency of 0.
      /// </summary>
      public Table(string projectId, int id, string name)
      {
         default_initialization();
         ProjectId = projectId;
         Id = id;
         this.TableName = name;
      }

      /// <summary>
      /// Exist only to support old xml encoding/decoding.
      /// </summary>
      public bool IsPromoted
      {
         get { return isPromoted; }
         set { isPromoted = value; }
      }

      /// <summary>
      /// Not checked against Versions; the default of 0 need not match any listed version id.
      /// </summary>
      public int DefaultVersion
      {
         get { return m_DefaultVersion; }
         set { m_DefaultVersion = value; }
      }

      public int DefaultFrequency
      {
         get { return m_DefaultFrequency; }
         set { m_DefaultFrequency = value; }
      }

      public bool Visible
      {
         get { return m_Visible; }
         set { m_Visible = value; }
      }

      public string TableName
      {
         get { return m_TableName; }
         set { m_TableName = value; }
      }

      public string FullName
      {
         get { return m_FullName; }
         set { m_FullName = value; }
      }

      public string ShortName
      {
         get { return m_ShortName; }
         set { m_ShortName = value; }
      }

      public string InternalName
      {
         get { return m_InternalName; }
         set { m_InternalName = value; }
      }

      public int Id
      {
         get { return m_Id; }
         set { m_Id = value; }
      }

      public string ProjectId
      {
         get { return m_ProjectId; }
         set { m_ProjectId = value; }
      }

      public ArrayList Labels
      {
         get { return m_Labels; }
         set { m_Labels = value; }
      }

      /// <summary>
      /// (WCF version) These are the labels
      /// </summary>
      [XmlIgnore()]
      public List<Label> _wcf_Labels
      {
         // Builds a new List on every read, so adding to the returned list leaves m_Labels
         // unchanged, although the Label objects are shared. Any element that is not a Label makes
         // the cast throw InvalidCastException.
         get
         {
            List<Label> list_of_labels = new List<Label>();
            foreach (Label item in m_Labels)
            {
               list_of_labels.Add(item);
            }
            return list_of_labels;
         }
         set
         {
            // Replaces the ArrayList rather than clearing it; an ArrayList obtained earlier from
            // Labels keeps the old items.
            m_Labels = new ArrayList();
            foreach (Label item in value)
            {
               m_Labels.Add(item);
            }
         }
      }

      public ArrayList Versions
      {
         get { return m_Versions; }
         set { m_Versions = value; }
      }

      /// <summary>
      /// (WCF version) These are the versions
      /// </summary>
      [XmlIgnore()]
      public List<TableVersion> _wcf_Versions
      {
         // Same copy-on-read scheme as _wcf_Labels; each read returns a fresh list of the shared
         // TableVersion objects.
         get
         {
            List<TableVersion> list_of_items = new List<TableVersion>();
            foreach (TableVersion item in m_Versions)
            {
               list_of_items.Add(item);
            }
            return list_of_items;
         }
         set
         {
            m_Versions = new ArrayList();
            foreach (TableVersion item in value)
            {
               m_Versions.Add(item);
            }
         }
      }

      public ArrayList Frequencies
      {
         get { return m_Frequencies; }
         set { m_Frequencies = value; }
      }

      /// <summary>
      /// (WCF version) These are the frequencies
      /// </summary>
      [XmlIgnore()]
      public List<TableFrequency> _wcf_Frequencies
      {
         // Same copy-on-read scheme as _wcf_Labels, applied to TableFrequency items.
         get
         {
            List<TableFrequency> list_of_items = new List<TableFrequency>();
            foreach (TableFrequency item in m_Frequencies)
            {
               list_of_items.Add(item);
            }
            return list_of_items;
         }
         set
         {
            m_Frequencies = new ArrayList();
            foreach (TableFrequency item in value)
            {
               m_Frequencies.Add(item);
            }
         }
      }

      /// <summary>
      /// Keys are version ids and values are FootnoteData. It is excluded from XML because
      /// XmlSerializer does not handle IDictionary types; FootnotesForXmlSerialization carries the
      /// same entries.
      /// </summary>
      [XmlIgnore()]
      public Hashtable Footnotes
      {
         get { return m_Footnotes; }
         set { m_Footnotes = value; }
      }

      /// <summary>
      /// WCF version
      /// </summary>
      [XmlIgnore()]
      public Dictionary<int, FootnoteData> _wcf_Footnotes
      {
         // Casts each key to int and each value to FootnoteData, so entries of other types put in
         // through Footnotes make this getter throw InvalidCastException.
         get
         {
            Dictionary<int, FootnoteData> footnotes = new Dictionary<int, FootnoteData>();
            foreach (int key in m_Footnotes.Keys)
            {
               footnotes.Add(key, (FootnoteData)m_Footnotes[key]);
            }
            return footnotes;
         }
         set
         {
            // Builds a new Hashtable, so a Hashtable obtained earlier from Footnotes no longer
            // reflects the table.
            m_Footnotes = new Hashtable();
            foreach (int key in value.Keys)
            {
               m_Footnotes.Add(key, value[key]);
            }
         }
      }

      /// <summary>
      /// The XML form of Footnotes: one IntFootnoteDataPair per entry, in Hashtable enumeration
      /// order, which is not sorted. The setter rebuilds the Hashtable, and a repeated _key in the
      /// array makes Hashtable.Add throw ArgumentException.
      /// </summary>
      public IntFootnoteDataPair[] FootnotesForXmlSerialization
      {
         get
         {
            ArrayList footnotes = new ArrayList(m_Footnotes.Count);
            foreach (int key in m_Footnotes.Keys)
            {
               IntFootnoteDataPair tableEntry = new IntFootnoteDataPair();
               tableEntry._key = key;
               tableEntry._value = (FootnoteData)m_Footnotes[key];
               footnotes.Add(tableEntry);
            }
            return (IntFootnoteDataPair[])footnotes.ToArray(typeof(IntFootnoteDataPair));
         }
         set
         {
            m_Footnotes = new Hashtable();
            foreach (IntFootnoteDataPair tableEntry in value)
            {
               m_Footnotes.Add(tableEntry._key, tableEntry._value);
            }
         }
      }

      /// <summary>
      /// Keyed by VersionFrequency, so lookups depend on its Equals and GetHashCode overrides. It
      /// is excluded from XML for the same reason as Footnotes.
      /// </summary>
      [XmlIgnore()]
      public Hashtable Mnemonics
      {
         get { return m_Mnemonics; }
         set { m_Mnemonics = value; }
      }

      /// <summary>
      /// Returns _wcf_Mnemonics Dictionary
      /// </summary>
      [XmlIgnore()]
      public Dictionary<VersionFrequency, MnemonicData> _wcf_Mnemonics
      {
         get
         {
            Dictionary<VersionFrequency, MnemonicData> official_data = new Dictionary<VersionFrequency, MnemonicData>();
            foreach (VersionFrequency key in m_Mnemonics.Keys)
            {
               official_data.Add(key, (MnemonicData)m_Mnemonics[key]);
            }
            return official_data;
         }
         set
         {
            // The Dictionary keys already obey VersionFrequency equality, so each one becomes a
            // distinct Hashtable key without conflict.
            m_Mnemonics = new Hashtable();
            foreach (VersionFrequency key in value.Keys)
            {
               m_Mnemonics.Add(key, value[key]);
            }
         }
      }

      /// <summary>
      /// The XML form of Mnemonics, using the same pair-array scheme as
      /// FootnotesForXmlSerialization but with a VersionFrequency key. Two entries with equal
      /// version and frequency ids make the setter throw ArgumentException.
      /// </summary>
      public IntMnemonicDataPair[] MnemonicsForXmlSerialization
      {
         get
         {
            ArrayList tableEntries = new ArrayList(m_Mnemonics.Count);
            foreach (VersionFrequency key in m_Mnemonics.Keys)
            {
               IntMnemonicDataPair tableEntry = new IntMnemonicDataPair();
               tableEntry._key = key;
               tableEntry._value = (MnemonicData)m_Mnemonics[key];
               tableEntries.Add(tableEntry);
            }
            return (IntMnemonicDataPair[])(tableEntries.ToArray(typeof(IntMnemonicDataPair)));
         }
         set
         {
            m_Mnemonics = new Hashtable();
            foreach (IntMnemonicDataPair tableEntry in value)
            {
               m_Mnemonics.Add(tableEntry._key, tableEntry._value);
            }
         }
      }
      public int addLabel(Label label)
      {
         return 0;
      }

      /// <summary>
      /// Linear search that returns the first Label with a matching Id, or null. Later labels with
      /// the same id are never returned.
      /// </summary>
      public Label getLabel(int label_id)
      {
         Label label = null;
         foreach (Label item in Labels)
         {
            if (item.Id == label_id)
            {
               label = item;
               break;
            }
         }
         return label;
      }

      /// <summary>
      /// Adds a version to the list of versions.
      /// </summary>
      /// <returns>New size of version list</returns>
      public int addVersion(string name, int id)
      {
         // Ids are not checked for duplicates. Adding an id that is already present appends a
         // second entry, and getVersion and getVersionName keep returning the first.
         Versions.Add(new TableVersion(name, id));
         return Versions.Count;
      }

      /// <summary>
      /// Given a version id, returns the name of the version.
      /// </summary>
      /// <returns>The name of the version, or null if not found.</returns>
      public string getVersionName(int id)
      {
         string version_name = null;
         foreach (TableVersion item in Versions)
         {
            if (item.id == id)
            {
               version_name = item.name;
               break;
            }
         }
         return version_name;
      }

      /// <summary>
      /// Given a version id, returns the version.
      /// </summary>
      /// <returns>The version, or null if not found.</returns>
      public TableVersion getVersion(int id)
      {
         TableVersion version = null;
         foreach (TableVersion item in Versions)
         {
            if (item.id == id)
            {
               version = item;
               break;
            }
         }
         return version;
      }

      /// <summary>
      /// Removes a version from the list.  NOTE: ignores the problem of removing data which
      /// references the given version.
      /// </summary>
      /// <returns>Size of the version list</returns>
      public int removeVersion(int id)
      {
         // Looks the version up by id, then removes that exact instance, since TableVersion uses
         // reference equality. Only the first match is removed, and an unknown id leaves the list
         // unchanged.
         TableVersion version = getVersion(id);
         if (version != null)
         {
            Versions.Remove(version);
         }
         return Versions.Count;
      }

      /// <summary>
      /// Adds a frequency to the list of frequencies.
      /// </summary>
      /// <returns>New size of frequency list</returns>
      public int addFrequency(string name, int id)
      {
         // As with addVersion, a repeated id is appended and hidden behind the first match in
         // later lookups.
         Frequencies.Add(new TableFrequency(name, id));
         return Frequencies.Count;
      }

      /// <summary>
      /// Given a frequency id, returns the name of the frequency.
      /// </summary>
      /// <returns>The name of the frequency, or null if not found.</returns>
      public string getFrequencyName(int id)
      {
         string frequency_name = null;
         foreach (TableFrequency item in Frequencies)
         {
            if (item.id == id)
            {
               frequency_name = item.name;
               break;
            }
         }
         return frequency_name;
      }

      /// <summary>
      /// Given a frequency id, returns the frequency.
      /// </summary>
      /// <returns>The frequency, or null if not found.</returns>
      public TableFrequency getFrequency(int id)
      {
         TableFrequency frequency = null;
         foreach (TableFrequency item in Frequencies)
         {
            if (item.id == id)
            {
               frequency = item;
               break;
            }
         }
         return frequency;
      }

      /// <summary>
      /// Removes a frequency from the list.  NOTE: ignores the problem of removing data which
      /// references the given frequency.
      /// </summary>
      /// <returns>Size of the frequency list</returns>
      public int removeFrequency(int id)
      {
         // Removes only the first frequency with this id; an unknown id changes nothing.
         TableFrequency frequency = getFrequency(id);
         if (frequency != null)
         {
            Frequencies.Remove(frequency);
         }
         return Frequencies.Count;
      }

      /// <summary>
      /// Adds mnemonic data for a given version/frequency combination.
      /// </summary>
      public void addMnemonicData(int version_id, int frequency_id, MnemonicData data)
      {
         // The key is a new VersionFrequency. Hashtable.Add throws ArgumentException if an equal
         // pair is already present, for example when (1, 2) is added twice, so call
         // removeMnemonicData first to replace data.
         Mnemonics.Add(new VersionFrequency(version_id, frequency_id), data);
      }

      /// <summary>
      /// Retrieves mnemonic data for a given version/frequency combination.
      /// </summary>
      /// <returns>MnemonicData reference, or null if not found.</returns>
      public MnemonicData getMnemonicData(int version_id, int frequency_id)
      {
         MnemonicData data = null;
         // A new key instance finds the stored entry only because VersionFrequency overrides
         // Equals and GetHashCode to compare ids.
         VersionFrequency key = new VersionFrequency(version_id, frequency_id);
         if (Mnemonics.ContainsKey(key))
         {
            data = (MnemonicData)Mnemonics[key];
         }
         return data;
      }

      /// <summary>
      /// Removes mnemonic data for a given version/frequency combination.
      /// </summary>
      public void removeMnemonicData(int version_id, int frequency_id)
      {
         VersionFrequency key = new VersionFrequency(version_id, frequency_id);
         if (Mnemonics.ContainsKey(key))
         {
            Mnemonics.Remove(key);
         }
      }

      /// <summary>
      /// Adds footnote data for a given version.
      /// </summary>
      public void addFootnoteData(int version_id, FootnoteData data)
      {
         // The version id is the only key, with no frequency component, unlike Mnemonics. A second
         // add for the same version throws ArgumentException.
         Footnotes.Add(version_id, data);
      }

      /// <summary>
      /// Retrieves footnote data for a given version.
      /// </summary>
      /// <returns>FootnoteData reference, or null if not found.</returns>
      public FootnoteData getFootnoteData(int version_id)
      {
         FootnoteData data = null;
         // A missing version gives null rather than an exception.
         if (Footnotes.ContainsKey(version_id))
         {
            data = (FootnoteData)Footnotes[version_id];
         }
         return data;
      }

      /// <summary>
      /// Removes footnote data for a given version.
      /// </summary>
      public void removeFootnoteData(int version_id)
      {
         // Removing a version that has no footnote data does nothing.
         if (Footnotes.ContainsKey(version_id))
         {
            Footnotes.Remove(version_id);
         }
      }

      /// <summary>
      /// The key/value holder that FootnotesForXmlSerialization uses to write each Footnotes entry.
      /// Its public fields and implicit parameterless constructor let XmlSerializer build it.
      /// </summary>
      public class IntFootnoteDataPair
      {
         public int _key;
         public FootnoteData _value;
      }

      /// <summary>
      /// The holder for Mnemonics entries; its key is a VersionFrequency, not an int.
      /// </summary>
      public class IntMnemonicDataPair
      {
         public VersionFrequency _key;
         public MnemonicData _value;
      }
   }

   /// <summary>
   /// Carries a table's id, names and project id without labels, versions or data.
   /// </summary>
   [Serializable()]
   public class TableName
   {
      private int m_Id;
      private string m_Name;
      private string m_ShortName;
      private string m_FullName;
      private string m_InternalName;

      private void default_initialization()
      {
         m_Id = 0;
         m_Name = null;
         m_ShortName = null;
         m_FullName = null;
         m_InternalName = null;
         m_ProjectId = string.Empty;
      }

      private string m_ProjectId = string.Empty;

      public TableName()
      {
         default_initialization();
      }

      /// <summary>
      /// FullName and InternalName stay null and ProjectId stays an empty string until they are
      /// set.
      /// </summary>
      public TableName(int id, string name, string shortname)
      {
         default_initialization();
         Id = id;
         Name = name;
         ShortName = shortname;
      }

      public int Id
      {
         get { return m_Id; }
         set { m_Id = value; }
      }

      public string Name
      {
         get { return m_Name; }
         set { m_Name = value; }
      }

      public string ShortName
      {
         get { return m_ShortName; }
         set { m_ShortName = value; }
      }

      public string FullName
      {
         get { return m_FullName; }
         set { m_FullName = value; }
      }

      public string InternalName
      {
         get { return m_InternalName; }
         set { m_InternalName = value; }
      }

      public string ProjectId
      {
         get { return m_ProjectId; }
         set { m_ProjectId = value; }
      }
   }
}
