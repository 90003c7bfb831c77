using System;
using System.Xml;
using System.Collections;
using System.Xml.Serialization;

namespace LANBEFEN.Persistence.Navigation
{
	/// <summary>
	/// This class represents lists.
	/// </summary>
	[ Serializable() ]
	[ XmlInclude( typeof( ClassificationListItem ) ) ]
	public class ClassificationList: Classification, ICloneable
	{
		private void default_initialization()
		{
			m_list  = new ArrayList();
		}

		public ClassificationList() { default_initialization(); }

		[ XmlElement( Type=typeof(ClassificationListItem) ) ]
		private ArrayList m_list;
		private Hashtable m_hdictionary;
		private Hashtable m_hdictionaryByName;
		private Hashtable m_hdictionaryByMemDbId;
		private Hashtable m_hdictionaryByDS2KCode;
		
		public ArrayList list
		{
			get { return m_list; }
			set { m_list = value; m_hdictionary = m_hdictionaryByName = m_hdictionaryByMemDbId = m_hdictionaryByDS2KCode = null; }
		}

		public String type
		{
			get { return "list"; }
		}
		/// <summary>
		/// Adds an item to the list
		/// </summary>
		/// <param name="newItem">the list item to add</param>
		public void addItem(ClassificationListItem newItem)
		{
			if( this.list != null )
				this.list.Add(newItem);
			m_hdictionary = m_hdictionaryByName = m_hdictionaryByMemDbId = m_hdictionaryByDS2KCode = null;
		}
		/// <summary>
		/// Returns the size of the classification list
		/// </summary>
		public int size()
		{
			if( this.list == null )
				return 0;
			return this.list.Count;
		}
		/// <summary>
		/// Removes all items from the list.
		/// </summary>
		public void clear()
		{
			if( this.list != null )
				this.list.Clear();
			m_hdictionary = m_hdictionaryByName = m_hdictionaryByMemDbId = m_hdictionaryByDS2KCode = null;
		}

		/// <summary>
		///  Selects or un-selects everything - cascades through the list
		/// </summary>
		public override void selectAll(Boolean b)
		{
			if( this.list != null)
				foreach(ClassificationListItem item in this.list)
					item.selected = b;
		}

		#region find
		/// <summary>
		/// Finds a list item based on ID
		/// </summary>
		/// <param name="id">the ID of the list item to find</param>
		/// <returns>the specified list item</returns>
		/// <exception cref="ItemNotFoundException">If the list item is not found</exception>
		private ClassificationListItem __find(String id)
		{
			ClassificationListItem item = null;

			if( id != null && this.size() > 0)
				item = (ClassificationListItem)this.HDictionary[id];

			// A null id, an empty list and an unknown id all end up here as ItemNotFoundException.
			if( item == null )
				throw new ItemNotFoundException("ClassificationList " + name + " - unable to find item: " + id);
			return item;
		}
		/// <summary>
		/// Finds a list item based on ID
		/// </summary>
		/// <param name="id">the ID of the list item to find</param>
		/// <returns>the specified list item</returns>
		/// <exception cref="ItemNotFoundException">If the list item is not found</exception>
		public ClassificationListItem findItem(String id)
		{
			return this.__find(id);
		}

		/// <summary>
		/// Finds a list item based on MemDB_ID
		/// </summary>
		/// <param name="MemDB_Id">the MemDB_ID of the item to find</param>
		/// <returns>the specified list item (null if not found)</returns>
		private ClassificationListItem __find(uint MemDB_Id)
		{
			ClassificationListItem item = null;
			if( this.size() > 0)
				foreach(ClassificationListItem listItem in this.list)
					if( item == null && MemDB_Id == listItem.MemDb_Id)
					{
						item = listItem;
						break;
					}
			return item;
		}

		/// <summary>
		/// Finds a list item based on MemDB_ID
		/// </summary>
		/// <param name="MemDb_Id">the MemDB_ID of the item to find</param>
		/// <returns>the specified list item (null if not found)</returns>
		public ClassificationListItem findItem(uint MemDb_Id)
		{
			return this.__find( MemDb_Id );
		}
		#endregion

		/// <summary>
		/// Finds an entry in the list and either selects it or not
		/// </summary>
		/// <param name="id">id of the item to select/deselect</param>
		/// <param name="selected">whether an item should be selected or not</param>
		public override void setSelectedState(String id, Boolean selected)
		{
			if(id == null)
				throw new ApplicationException("ClassificationList.setSelectedState - null id passed in");
			try
			{
				// An unknown id is silently ignored; only a null id is reported to the caller.
				ClassificationListItem item = __find(id);
				item.selected = selected;
			}
			catch( ItemNotFoundException ) 
			{}
		}

		/// <summary>
		/// Finds an entry in the list and sets it's visibility
		/// </summary>
		/// <param name="id">id of the item to show/hide</param>
		/// <param name="visible">whether an item should be visible or not</param>
		public override void setVisibleState(String id, Boolean visible)
		{
			if(id == null)
				throw new ApplicationException("ClassificationList.setVisibleState - null id passed in");
			try
			{
				ClassificationListItem item = __find(id);
				item.visible = visible;
			}
			catch( ItemNotFoundException ) 
			{}
		}


		/// <summary>
		/// Generates the list of IDs that are selected
		/// </summary>
		public override void generateSelections()
		{
			// Selections are rebuilt from scratch, so items deselected since the last call drop
			// out.
			this.clearSelections();
			
			if( this.size() > 0)
				foreach(ClassificationListItem item in this.list)
					if(item.selected)
						selection.addSelection( item.ID );
		}

		/// <summary>
		/// Count items that are selected
		/// </summary>
		/// <returns>the number of items selected</returns>
		private int __getSelectedCount()
		{
			int count = 0;
			if( this.list != null)
				foreach(ClassificationListItem child in this.list)
					if( child.selected)
						count ++;
			return count;
		}
		/// <summary>
		/// Count items that are selected
		/// </summary>
		/// <returns>the number of items selected</returns>
		public override int countCurrentSelections()
		{
			int iSize = 0;
			// Once a selection object exists its count is used, which may differ from the item
			// flags until generateSelections runs again.
			if (m_selection != null)
			{
				iSize = m_selection.values.Count;
			}
			else
			{
				iSize = __getSelectedCount();
			}
			return iSize;
		}

		/// <summary>
		/// Count items that are visible
		/// </summary>
		/// <returns>the number of items visible</returns>
		public override int countVisible()
		{
			int count = 0;
			if( this.list != null)
				foreach(ClassificationListItem child in this.list)
					if( child.visible)
						count ++;
			return count;
		}
		/// <summary>
		/// Converts the current classification into XML
		/// </summary>
		/// <param name="databaseName">the name to give the database</param>
		/// <returns>an XmlDocument with the classification data</returns>
		public override System.Xml.XmlDocument generateXML( String databaseName )
		{
			XmlDocument doc = new XmlDocument();
			XmlElement classification;
			classification = doc.CreateElement("classification");
			if (name != null)
				classification.SetAttribute("name",name);
			if (description != null)
				classification.SetAttribute("description",description);
			if (databaseName != null)
				classification.SetAttribute("databaseName",databaseName);
			if (timestamp != null)
				classification.SetAttribute("timestamp",timestamp);
			// ID is always written, even when other attributes are left out because they are null.
			classification.SetAttribute("classificationID", ""+ID);

			if( this.list != null)
			{
				XmlElement lst = doc.CreateElement("list");
				foreach(ClassificationListItem item in this.list)
				{
					XmlElement xmlitem = doc.CreateElement("item");
					if( item.Name != null)
						xmlitem.SetAttribute("name",item.Name);
					if( item.description != null)
						xmlitem.SetAttribute("description",item.description);
					if( item.ID != null)
						xmlitem.SetAttribute("itemID",item.ID);
					if( item.DS2KCode != null)
						xmlitem.SetAttribute("DS2KCode",item.DS2KCode);
					lst.AppendChild(xmlitem);
				}
				classification.AppendChild(lst);
			}
			doc.AppendChild(classification);
			return doc;
		}

		/// <summary>
		/// Strips the object of the text of names.
		/// </summary>
		public override void Strip()
		{
			// Names are only cleared once; later calls do nothing, even for items added after the
			// first strip.
			if( this.__stripped )
				return;

			if( this.list != null)
				foreach(ClassificationListItem item in this.list)
					item.Name = null;

			this.__stripped = true;
		}

		/// <summary>
		/// Deep clone this object
		/// </summary>
		public Object Clone()
		{
			ClassificationList clone = new ClassificationList();
			clone.name = this.name;
			clone.description = this.description;
			clone.ID = this.ID;
			clone.id_dict = this.id_dict;
			clone.timestamp = this.timestamp;
			clone.byteCompressedXML = this.byteCompressedXML;
			clone.byteCompressedXML3 = this.byteCompressedXML3;
			clone.OriginalSize = this.OriginalSize;
			clone.FileName = this.FileName;
			// The lookup tables are not copied; the clone builds its own from its cloned items on
			// first use.
			if( this.list != null)
				foreach(ClassificationListItem item in this.list)
					clone.addItem((ClassificationListItem)item.Clone());
			return clone;
		}

		/// <summary>
		/// Built lazily from m_list on first read and rebuilt after list, addItem or clear change
		/// it; items added straight to the returned list are missing from it. Duplicate IDs
		/// keep the last item; a null ID makes Hashtable throw.
		/// </summary>
		[ XmlIgnore() ]
		public override Hashtable HDictionary
		{
			get
			{
				if( this.m_hdictionary == null)
				{
					// initialize hashtable
					m_hdictionary = new Hashtable();
					foreach( ClassificationListItem m_item in this.m_list)
						m_hdictionary[m_item.ID] = m_item;
				}
				return m_hdictionary;
			}
		}

		/// <summary>
		/// Built like HDictionary. Items sharing a Name keep the last one; a null Name, as
		/// left by Strip, makes Hashtable throw.
		/// </summary>
		[ XmlIgnore() ]
		public override Hashtable HDictionaryByName
		{
			get
			{
				if( this.m_hdictionaryByName == null)
				{
					// initialize hashtable - by name
					m_hdictionaryByName = new Hashtable();
					foreach( ClassificationListItem m_item in this.m_list)
						m_hdictionaryByName[m_item.Name] = m_item;
				}
				return m_hdictionaryByName;
			}
		}

		[ XmlIgnore() ]
		public override Hashtable HDictionaryByMemDbId
		{
			get
			{
				if( this.m_hdictionaryByMemDbId == null)
				{
					// initialize hashtable - by MemDbId
					m_hdictionaryByMemDbId = new Hashtable();
					foreach( ClassificationListItem m_item in this.m_list){
						// The key is boxed as uint, so lookups must also pass a uint; an int key
						// of the same value will not match.
						m_hdictionaryByMemDbId[(uint)m_item.MemDb_Id] = m_item;
					}
				}
				return m_hdictionaryByMemDbId;
			}
		}

		/// <summary>
		/// Built like HDictionary. Items with a null DS2KCode are left out; a duplicate code
		/// keeps the last item.
		/// </summary>
		[ XmlIgnore() ]
		public override Hashtable HDictionaryByDS2KCode
		{
			get
			{
				if( this.m_hdictionaryByDS2KCode == null)
				{
					// initialize hashtable - by DS2KCode
					m_hdictionaryByDS2KCode = new Hashtable();
					foreach( ClassificationListItem m_item in this.m_list)
						if( m_item.DS2KCode != null)
							m_hdictionaryByDS2KCode[m_item.DS2KCode] = m_item;
				}
				return m_hdictionaryByDS2KCode;
			}
		}
	}
}
