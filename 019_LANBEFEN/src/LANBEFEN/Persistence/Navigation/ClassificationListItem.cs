/*
 * Serializable classification list item with a name, id, description, visible and selected flags,
 * an in-memory index and a code. It can be cloned field by field, and it orders itself by id
 * against other items or against plain strings.
 */
using System;
using System.Xml;
using System.Xml.Serialization;
using System.Xml.Schema;

#pragma warning disable 1591

namespace LANBEFEN.Persistence.Navigation
{
    [Serializable()]
    public class ClassificationListItem : ICloneable, IComparable, INode
	{
		private string m_name;
		private string m_description;
		private string m_id = "";
		private bool m_visible = true;
		private bool m_selected;
		private int m_memdb_id = -1;
		private string m_DS2KCode;

		/// <summary>
		/// Repeats the field initializers, so a new item starts with empty strings, visible, not
		/// selected, MemDb_Id -1 and a null DS2KCode.
		/// </summary>
		void default_initialization()
		{
			m_name = "";
			m_id = "";
			m_description = "";
			m_visible = true;
			m_selected = false;
			m_memdb_id = -1;
			m_DS2KCode = null;
		}

		public ClassificationListItem()
		{
			default_initialization();
		}

		/// <summary>
		/// Method: name
		/// </summary>
		[ XmlElement("name", typeof(string)) ]
		public string Name
		{
			set {
				m_name = value;
			}

			get {
				return m_name;
			}
		}

		/// <summary>
		/// Method: id
		/// </summary>
		[ XmlElement("id", typeof(string)) ]
		public string ID
		{
			set {
				m_id = value;
			}

			get {
				return m_id;
			}
		}

		/// <summary>
		/// Method: description
		/// </summary>
		public string description
		{
			set {
				m_description = value;
			}

			get {
				return m_description;
			}
		}

		/// <summary>
		/// Method: visible
		/// </summary>
		public bool visible
		{
			set {
				m_visible = value;
			}

			get {
				return m_visible;
			}
		}

		/// <summary>
		/// Method: selected
		/// </summary>
		public bool selected
		{
			set {
				m_selected = value;
			}

			get {
				return m_selected;
			}
		}
		
		/// <summary>
		/// Method MemDb_Id
		/// </summary>
		public int MemDb_Id
		{
			set {
				m_memdb_id = value;
			}

			get {
				return m_memdb_id;
			}
		}

		/// <summary>
		/// Method DS2KCode
		/// </summary>
		public string DS2KCode
		{
			set {
				m_DS2KCode = value;
			}

			get {
				return m_DS2KCode;
			}
		}

		/// <summary>
        /// Method Clone
		/// </summary>
		/// <returns></returns>
		public object Clone() {
			// Copies each of the seven properties into a new item. Strings are immutable, so the
			// copy shares nothing that can change under the original.
			ClassificationListItem response = new ClassificationListItem();

			response.Name = Name;
			response.description = description;
			response.ID = ID;
			response.visible = visible;
			response.selected = selected;
			response.MemDb_Id = MemDb_Id;
			response.DS2KCode = DS2KCode;
			
			return (Object)response;
		}

		/// <summary>
		/// Method: CompareTo
		/// </summary>
		/// <param name="obj"></param>
		/// <returns></returns>
		public int CompareTo(Object obj) {
			// A string argument is compared directly with this id, so a caller can compare an item
			// with a bare id.
			if (obj is String) {
				return m_id.CompareTo((string)obj);
			}
			else {
				// Any other argument is cast to ClassificationListItem. Ids compare as text, not
				// as numbers, so id "10" sorts before "9".
				return m_id.CompareTo(((ClassificationListItem) obj).ID);
			}
		}
	}
}
