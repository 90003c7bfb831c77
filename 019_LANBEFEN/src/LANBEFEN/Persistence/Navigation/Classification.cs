using System;
using System.Collections;
using LANBEFEN.Timeseries;
using System.Xml;
using System.Xml.Serialization;

namespace LANBEFEN.Persistence.Navigation
{
	/// <summary>
	/// The analog of a PR Subtags in a classification.
	/// </summary>
	[Serializable()][XmlInclude(typeof(SeriesNode))]
	public class Classification : ICloneable
	{
		string m_name;
		ulong m_ID;
		string m_description;
		ulong m_id_dict;
		string m_timestamp;
		/// <summary>
		/// Compressed content is skipped by binary serialization and, through the properties, by
		/// XML serialization too, so a deserialized copy has both arrays null.
		/// </summary>
		[NonSerialized]byte[] m_CompressedXML;
		[NonSerialized]byte[] m_CompressedXML3;
		long m_OriginalSize;
		string m_FileName;
		public bool Zip;
		public bool Filter;
		public Actions Action;
		protected ClassificationSelection m_selection;
        public enum Actions
        {
            Refresh,
            Update
        };
        /// <summary>
        /// Set by derived classes; only declared here.
        /// </summary>
        protected bool __stripped=false;
		/// <summary>
		/// m_id_dict and m_CompressedXML3 are not reset here and keep their defaults of zero and
		/// null.
		/// </summary>
		private void default_initialization()
		{
			m_name="";
			m_description="";
			m_ID=0;
			// The selection is created with a back reference to this classification and is never
			// null after construction.
			m_selection=new ClassificationSelection(this);
			m_timestamp="";
			m_CompressedXML=null;
			m_OriginalSize=0;
			m_FileName=null;
		}
		public Classification():base()
		{
			default_initialization();
		}
        /// <summary>
        /// The name as an enum
        /// </summary>
        public Navigation.ClassificationName nameEnum
        {
            get
            {
                // The cast goes through int, so an ID above int range wraps before mapping to the
                // enum.
                return (Navigation.ClassificationName)(int)m_ID;
            }
        }
        /// <summary>
        /// Classification name
        /// </summary>
		public string name
		{
			get
			{
				return m_name;
			}
			set
			{
				m_name=value;
			}
		}
        /// <summary>
        /// Classification description
        /// </summary>
		public string description
		{
			get
			{
				return m_description;
			}
			set
			{
				m_description=value;
			}
		}
        /// <summary>
        /// The ID -- when it comes from PR, it is base the name of the classification
        /// </summary>
		public ulong ID
		{
			get
			{
				return m_ID;
			}
			set
			{
				m_ID=value;
			}
		}
        /// <summary>
        /// The selection object for the classification
        /// </summary>
        public ClassificationSelection selection
        {
            // Read-only: the selection object is replaced only by clearSelections when it is null.
            get
            {
                return m_selection;
            }
        }
        /// <summary>
        /// This property is only used for XML serialization -- do not use it for any other purpose!
        /// </summary>
        public string[] selectionForXml
        {
            // Returns the current selection values as strings; the cast throws if a value is not a
            // string.
            get
            {
                return (string[])m_selection.values.ToArray(typeof(string));
            }
            // Replaces all existing selections with the deserialized list in order; a null array
            // throws.
            set
            {
                m_selection.clear();
                foreach (string val in value)
                {
                    m_selection.addSelection(val);
                }
            }
        }
        /// <summary>
        /// If a copy of the full classification dictionary with this classification's model and timestamp on
        /// the client is in the local dictionary cache, then this property which represents the classification's
        /// database ID will be non-zero
        ///
        /// The name for the database parameters is derived from the fact that it could also be thought of as
        /// the dictionary's ID.  It is the database PrimaryKey ID for dictionaries in the tsdict table
        /// </summary>
        public ulong id_dict
        {
            get
            {
                return m_id_dict;
            }
            set
            {
                m_id_dict = value;
            }
        }
        /// <summary>
        /// Base clases will always return 'base'
        /// </summary>
        public string type
        {
            get
            {
                return "base";
            }
        }
        /// <summary>
        /// This represents the date of the last change to the classification
        /// If the classification is a complete from scratch one then this time
        /// will be the time it was retrieved from the database and similarly
        /// for classifications constructed from codes, it will be the current
        /// system date and time
        /// NOTE: This is different from the timestamp used by the local dictionary cache
        /// which is as to when the copy of the dictionary was saved in the local cache
        /// </summary>
        public string timestamp
        {
            get
            {
                return m_timestamp;
            }
            set
            {
                m_timestamp = value;
            }
        }
        /// <summary>
        /// Excluded from XML output; carried only in memory and by Clone.
        /// </summary>
        [XmlIgnore]public byte[] byteCompressedXML
        {
            get
            {
                return m_CompressedXML;
            }
            set
            {
                m_CompressedXML = value;
            }
        }
        [XmlIgnore]
        public byte[] byteCompressedXML3
        {
            get
            {
                return m_CompressedXML3;
            }
            set
            {
                m_CompressedXML3 = value;
            }
        }
        public long OriginalSize
        {
            get
            {
                return m_OriginalSize;
            }
            set
            {
                m_OriginalSize = value;
            }
        }
        public string FileName
        {
            get
            {
                return m_FileName;
            }
            set
            {
                m_FileName = value;
            }
        }

        /// <summary>
        /// The selection and visibility methods below do nothing in the base class and are meant to
        /// be overridden.
        /// </summary>
        public virtual void selectAll(bool b)
        {

        }
        public virtual void setSelectedState(ulong id, bool selected)
        {

        }
        public virtual void setSelectedState(string id, bool selected)
        {

        }
        public virtual void setVisibleState(ulong id, bool visible)
        {

        }
        public virtual void setVisibleState(string id, bool visible)
        {

        }
        /// <summary>
        /// Generate selections - typically selections are precomputed, but this metod provides a way to force it
        /// when they are subsequently added it must call the clear() method to blank out the previous ones
        /// </summary>
        public virtual void generateSelections()
        {
           

        }
        /// <summary>
        /// The base class returns an empty document regardless of databaseName.
        /// </summary>
        public virtual XmlDocument generateXML(string databaseName)
        {
            XmlDocument doc = new XmlDocument();
            return doc;
        }
        /// <summary>
        /// Recreates the selection if it was lost, otherwise empties it in place so existing
        /// references see the change.
        /// </summary>
        public void clearSelections()
        {
            if (m_selection == null)
                m_selection = new ClassificationSelection(this);
            else
                m_selection.clear();
        }
        /// <summary>
        /// Zero when there is no selection object; otherwise the number of stored values,
        /// duplicates included.
        /// </summary>
        public virtual int countCurrentSelections()
        {   
            int count = 0;
            
            if (m_selection != null)
                count=m_selection.values.Count;
            
            return count;
        }
        /// <summary>
        /// Counts the number of visible nodes in SeriesNodes as defiend by the classification
        /// </summary>
        public virtual int countVisible()
        {
            // The base class has no nodes, so it always reports zero.
            int count = 0;
           
            return count;
        }

        public virtual void Strip()
        {
           

        }
        /// <summary>
        /// Clone all the classifications
        /// </summary>
        public object Clone()
        {
            // Always creates a base Classification even when called on a derived instance, so
            // derived state is lost.
            Classification classification = new Classification();
            
            classification.name = this.name;
            classification.description = this.description;
            classification.ID = this.ID;
            classification.id_dict = this.id_dict;
            classification.timestamp = this.timestamp;
            // The compressed arrays are shared with the clone, not copied, so changing bytes in
            // one shows in the other.
            classification.byteCompressedXML = this.byteCompressedXML;
            classification.byteCompressedXML3 = this.byteCompressedXML3;
            classification.OriginalSize = this.OriginalSize;
            classification.FileName = this.FileName;

            return classification;
        }
        /// <summary>
        /// The lookup tables below are null in the base class; callers must check for null unless
        /// they hold a derived type.
        /// </summary>
        [XmlIgnore]
        public virtual Hashtable HDictionary
        {
            get
            {
                return null;
                
            }
            
        }
        [XmlIgnore]
        public virtual Hashtable HDictionaryByName
        {
            get
            {
                return null;
            }
           
        }
        [XmlIgnore]
        public virtual Hashtable HDictionaryByMemDbId
        {
            get
            {
                return null;
            }
            
        }
        [XmlIgnore]
        public virtual Hashtable HDictionaryByDS2KCode
        {
           
            get
            {
                return null;
            }
        }
	}
}
