/*
 * Abstract base for the nodes of a navigation classification tree. A node holds a name, id,
 * description, extra text columns, display flags, ordering values and an optional list of child
 * nodes. Name, id, description and order map to named XML elements, and children serialize as
 * ClassificationNode or CategoryNode elements. Nodes sort by id and can also be compared directly
 * with an id string.
 */
using System;
using System.Xml;
using System.Xml.Serialization;
using System.Collections;

namespace LANBEFEN.Persistence.Navigation
{
	[Serializable]
	public  abstract class ClassificationNode: System.IComparable , INode
    {
        #region Enums
		public enum NodeState  {Unspecified, Open, Closed, Expanded};
      #endregion
        #region Members
        private string m_name;
		private string m_description;
		private string m_id;
		private string m_add_col1;
		private string m_add_col2;
		private string m_add_col3;
		private bool m_visible = true;
		private bool m_selected;
        /// <summary>
        /// Order and MemDb_Id both start at -1 rather than 0.
        /// </summary>
        private int m_category_order = -1;
        private int m_memdb_id = -1;
        private string m_DS2KCode;
        private NodeState m_state;
		private ArrayList m_children;
         #endregion
		/// <summary>
		/// Only name, description and id start as empty strings. m_children and the add_col and
		/// other unset fields stay null until assigned.
		/// </summary>
		void default_initialization()
		{
			m_name = "";
			m_description = "";
			m_id = "";
			m_visible = true;
			m_selected = false;
			m_memdb_id = -1;
            m_DS2KCode = null;
            m_state = NodeState.Unspecified;
        }
		
		public ClassificationNode() { default_initialization(); }
		
        [XmlElement("name")]
        public string Name { get { return m_name; } set { m_name = value; } }

        [XmlElement("id")]
        public string ID { get { return m_id; } set { m_id = value; } }

        [XmlElement("description")]
        public string Description { get { return m_description; } set { m_description = value; } }

        public string add_col1 { get { return m_add_col1; } set { m_add_col1 = value; } }

        public string add_col2 { get { return m_add_col2; } set { m_add_col2 = value; } }

        public string add_col3 { get { return m_add_col3; } set { m_add_col3 = value; } }

        public string DS2KCode { get { return m_DS2KCode; } set { m_DS2KCode = value; } }

        [XmlElement(Type = typeof(ClassificationNode))]
        [XmlElement(Type = typeof(CategoryNode))]
        public ArrayList children { get { return m_children; } set { m_children = value; } }

        public bool visible { get { return m_visible; } set { m_visible = value; } }

        public bool selected { get { return m_selected; } set { m_selected = value; } }

        public NodeState state { get { return m_state; } set { m_state = value; } }

        
        [XmlElement("category_order")]
        public int Order 
        { 
            get { return m_category_order; } 
            set { m_category_order = value; } 
        }

        public int MemDb_Id { get { return m_memdb_id; } set { m_memdb_id = value; } }
        

		/// <summary>
		/// The list is created on the first child with capacity 1, so children stays null on a leaf
		/// until something is added.
		/// </summary>
		public void addChild(ClassificationNode child)
		{
			if(children == null)
				m_children = new ArrayList(1);

			children.Add(child);
		}

        /// <summary>
        /// Compares this node's id with a bare id string or with another node's ID, using
        /// culture-sensitive string comparison. An argument of any other type fails the cast and
        /// throws InvalidCastException.
        /// </summary>
        public int CompareTo(object obj)
        {
            if (obj is string)
                return m_id.CompareTo((string)obj);
            else
                return m_id.CompareTo(((ClassificationNode)obj).ID);
        }
	}
}
