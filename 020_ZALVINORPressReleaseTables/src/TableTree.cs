using System; // Serializable
using System.Collections; // SortedList

namespace ZALVINOR.PressReleaseTables {
	/// <summary>
	/// A table tree object defines a single entry point for a printer of a press
	/// release.  Because the table tree object is (generally) the root of a collection
	/// of nodes (TableNode), in addition to maintaining some descriptive properties
	/// about the root of the tree, it is beneficial to contain algorithms that operate
	/// over the set of nodes in the collection, such as finding a node by its id.
	/// </summary>
	[Serializable]
	public class TableTree {
		private		string		m_Name;
		private		int			m_Id;
		private		TableNode	m_Root;

		/// <summary>
		/// Initializes the object's attributes to default values.
		/// </summary>
		private void default_initialization() {
			m_Name = null;
			m_Id = 0;
			m_Root = null;
		}

		public		TableTree() {
			default_initialization();
		}
		
		/// <summary>
		/// This convenience constructor is expected to be called with the name, id, and
		/// root of the tree view to create.
		/// </summary>
		/// <param variableName="name">The name of the tree.</param>
		/// <param variableName="id">The table set id.</param>
		/// <param variableName="root">The root of the tree.</param>
		public		TableTree (string name, int id, TableNode root) {
			default_initialization();
			Name = name;
			Id = id;
			Root = root;
		}
		
		/// <summary>
		/// This convenience constructor initializes the object from a root node only.
		/// </summary>
		/// <param variableName="root"></param>
		public		TableTree (TableNode root) {
			default_initialization();
			Root = root;
		}
	
		public		string	Name			{	get{ return m_Name;}		set{ m_Name = value;} }
		public		int		Id				{	get{ return m_Id;}			set{ m_Id = value;} }
		public		TableNode	Root		{	get{ return m_Root;}		set{ m_Root = value;} }		

		/// <summary>
		/// Depth-first search that checks only descendants, never the node passed in, so the root's
		/// own Id is never matched.
		/// </summary>
		private TableNode __find(TableNode node, int id) {
			TableNode ret = null;
			if(node != null) {
				if(node.ChildNodes != null) {
					foreach(TableNode t in node.ChildNodes.Values) {
						// Once a deeper call has found a match, later siblings are skipped because
						// ret is no longer null.
						if(ret == null) {
							if(t.Id == id) {
								ret = t;
								// On duplicate Ids the first hit in key order, searching depth
								// first, wins.
								break;
							} else {
								ret = __find(t, id);
							}
						}
					}
				}
			}
			return ret;
		}

		public TableNode find(int id) {
			TableNode ret = null;

			// An empty tree gives null rather than throwing; null also means the id was not found.
			if(this.Root != null) {
				ret = __find(this.Root, id);
			}

			return ret;
		}
	}
}
