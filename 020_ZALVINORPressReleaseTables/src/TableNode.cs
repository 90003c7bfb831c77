using System; // Serializable
using System.Collections; // SortedList
using System.Xml.Serialization; // XmlIgnoreAttribute

using System.Collections.Generic;

namespace ZALVINOR.PressReleaseTables {

	/// <summary>
	/// Defines a table node object.  Objects of this type represents a starting point 
	/// for a printer in a tree of release tables.  A release table tree is a recursive 
	/// structure of the same type where each node of the tree is contains pointers to the 
	/// objects child nodes.  This structure allows for an unbounded level of sub-groupings 
	/// of tables in a press release.   
	/// </summary>
	[Serializable]
	public class TableNode {
		// identifier attributes
		private		int			m_Id;
		private		string		m_ProjectId = String.Empty;
		private		string		m_Text;
		private		bool		m_HasTables;

		// tree structure attributes
		private		SortedList	m_ChildNodes;
		private		ArrayList	m_Tables;
		
		//UI specific attributes
		private		bool		m_Visible;
		private		bool		m_Ghosted;

		/// <summary>
		/// This method initializes the attributes of the object to default values.
		/// </summary>
		private void default_initialization() {
			m_Id = 0;
			m_ProjectId = String.Empty;
			m_Text = null;
			m_HasTables = false;
			m_ChildNodes = new SortedList();
			m_Tables = new ArrayList();
			m_Visible = false;
			m_Ghosted = false;
		}

		private List<int> _tablesIds = new List<int>();

		public		TableNode() {
			default_initialization();
		}
	
		public		TableNode (int id, string text, bool hasTables) {
			default_initialization();
			Id = id;
			Text = text;
			HasTables = hasTables;
		}
	
		/// <summary>
		/// This convenience constructor initializes the object with all of the data expected
		/// from the database.
		/// </summary>
		public		TableNode (int id, string text, bool visible, bool hasTables) {
			default_initialization();
			Id = id;
			Text = text;
			HasTables = hasTables;
			Visible = visible;
		}							   

		/// <summary>
		/// This method returns an iterator for a subtree of table nodes starting with the
		/// receiving table node as the root of the tree.
		/// </summary>
		/// <returns>An iterator over the subtree starting at the receiving table node.</returns>
		public		IEnumerator		GetEnumerator() {
			return new TableCategoriesIterator (this);
		}

		public		int		Id				{	get{ return m_Id;}			set{ m_Id = value;} }
		public		string ProjectId			{	get{ return m_ProjectId;}		set{ m_ProjectId = value;} }
		public		string	Text			{	get{ return m_Text;}		set{ m_Text = value;} }
		public		bool	HasTables		{	get{ return m_HasTables;}	set{ m_HasTables = value;} }

		[XmlIgnore]
		public		SortedList	ChildNodes {
			get{ return m_ChildNodes;}
			set{ m_ChildNodes = value;}
		}

		/// <summary>
		/// For web services serialization we provide this collection version of the sorted list serialization
		/// </summary>
		[XmlIgnore]
		public SortedList<int, TableNode> _wcf_ChildNodes {
			// Builds a new typed copy on every read, so adding to the returned list never changes
			// this node's children.
			get {
				var sl = new SortedList<int, TableNode>();
				foreach (int key in m_ChildNodes.Keys)
				{
					// The cast throws InvalidCastException if a key is not an int or a value is
					// not a TableNode.
					sl.Add(key, (TableNode)m_ChildNodes[key]);
				}
				return sl;
			}
			set {
				// Replaces the whole child list, so children set earlier are dropped; a null value
				// throws before any copy.
				m_ChildNodes = new SortedList();
				foreach (int key in value.Keys)
				{
					m_ChildNodes.Add(key, value[key]);
				}
			}
		}

		/// <summary>
		/// For web services serialization we provide this array version of sorted list serialization
		/// </summary>
		public IntTableNodePair[] ChildNodesforXmlSerialization
		{
			get
			{
				// Sized to the child count, and keys come out in sorted key order, so the array
				// order matches ChildNodes.
				ArrayList childNodes = new ArrayList(m_ChildNodes.Count);
				foreach (int key in m_ChildNodes.Keys)
				{
					var ftn = new IntTableNodePair { _key = key, _value = (TableNode) m_ChildNodes[key] };
					childNodes.Add(ftn);
				}
				// ToArray with the element type is needed to get a typed IntTableNodePair[] rather
				// than object[] back from ArrayList.
				return (IntTableNodePair[]) childNodes.ToArray(typeof (IntTableNodePair));
			}
			set
			{
				// Add throws ArgumentException on a duplicate _key, leaving only the pairs before
				// it in the new list.
				m_ChildNodes = new SortedList();
				foreach (IntTableNodePair ic_ftn in value)
				{
					m_ChildNodes.Add(ic_ftn._key, ic_ftn._value);
				}
			}
		}

		/// <summary>
		/// Public fields with a parameterless constructor let XmlSerializer write and read each
		/// child pair.
		/// </summary>
		public class IntTableNodePair {
			/// <summary>
			/// Same as a KeyValuePair<int, TableNode>.  We can't serialize the KeyValuePair directly
			/// because the key is staticly defined as readonly, when inflating with the xml
			/// serializer, we would get a runtime error: "Element KeyValuePair does not contain any
			/// writeable members."
			/// </summary>
			public int _key;
			public TableNode _value;
		}

		public		ArrayList	Tables {
			get{ return m_Tables;}
			set{ m_Tables = value;}
		}

		[XmlIgnore]
		public List<Table> _wcf_Tables {
			// Always returns null and ignores writes, so tables never travel through this member;
			// Tables and TablesIds do.
			get { return null; }
			set { }
		}

		/// <summary>
		/// Kept apart from Tables; nothing here keeps the two lists in step.
		/// </summary>
		public List<int> TablesIds { get { return _tablesIds; } set { _tablesIds = value; } }

		public		bool	Visible		{	get{ return m_Visible;}		set{ m_Visible = value;} }
		public		bool	Ghosted		{	get{ return m_Ghosted;}		set{ m_Ghosted = value;} }
	}

	/// <summary>
	/// This is the default iterator for the TableNode collection type.
	/// </summary>
	public class TableCategoriesIterator : IEnumerator {
		public		Object	Current{ get{ return treeIterator.Current;}}

		/// <summary>
		/// The whole subtree is copied at construction, so nodes added to the tree later do not
		/// show up in this iteration.
		/// </summary>
		private		ArrayList flattenedTree = new ArrayList();
		private		IEnumerator	treeIterator;

		public		TableCategoriesIterator (TableNode rootCategory) {
			FlattenTree (rootCategory);
			treeIterator = flattenedTree.GetEnumerator();
		}
	
		/// <summary>
		/// Pre-order walk: a parent comes before its children, and siblings follow ChildNodes key
		/// order. A null child or null ChildNodes is skipped.
		/// </summary>
		private		void	FlattenTree (TableNode node) {
			if	(node != null) {
				flattenedTree.Add (node);
				if	(node.ChildNodes != null) {
					foreach	(TableNode child in node.ChildNodes.Values)
						FlattenTree (child);
				}
			}
		}
		
		public		virtual void Reset() {
			treeIterator.Reset();
		}

		public		bool		MoveNext() {
			return		treeIterator.MoveNext();
		}
	}
}
