using System;
using System.Collections;
using System.Xml;
using System.Xml.Serialization;

namespace LANBEFEN.Persistence.Navigation
{
	/// <summary>
	/// A class that implements a Classification Tree
	/// </summary>
	[Serializable]
	public class ClassificationTree:Classification, ICloneable
	{
		/// <summary>
		/// The root may be null; every walk below checks for that before descending.
		/// </summary>
		private ClassificationNode m_root; 

		/// <summary>
		/// Lookup tables built lazily on first read and never rebuilt here, so a root set or
		/// children changed after a first lookup leave them out of date.
		/// </summary>
		private Hashtable m_hdictionary;
		private Hashtable m_hdictionaryByName;
		private Hashtable m_hdictionaryByMemDbId;
		private Hashtable m_hdictionaryByDS2KCode;

		private void default_initialization()
		{
			m_root = null;
		}

		/// <summary>
		/// Constructor
		/// </summary>
		public ClassificationTree()
		{
			default_initialization();
		}

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="root">root of the dataset tree</param>
		public ClassificationTree(ClassificationNode root)
		{
			default_initialization();

			this.root = root;
		}

		/// <summary>
		/// Gets or sets the root 
		/// </summary>
		public ClassificationNode root
		{
			get { return m_root;  }
			set { m_root = value;	}
		}
		/// <summary>
		/// Read-only property which returns the type of classification.
		/// </summary>
		public string type
		{
			get { return "tree"; }
		}

		/// <summary>
		/// Recursively sets every descendant to b, keeping the selection list in step: an id is
		/// added only when a child turns on and removed only when it turns off, so repeated calls
		/// add no duplicates.
		/// </summary>
		private void __setChildrenSelected(ClassificationNode node, bool b)
		{
			if(node != null)
			{
				if(node.children != null)
				{
					foreach(ClassificationNode child in node.children)
					{
						// Comparing before assigning is what keeps the selection list from gaining
						// a second copy of an id already selected.
						if(child.selected != b)
						{
							// this will get called when the root node is turned on or off, or 
							// all nodes are selected/ deselected
							if(child.selected == false)
							{
								// child is being made true, need to add the selection
								m_selection.addSelection(child.ID);
							}
							else
							{
								m_selection.values.Remove(child.ID);
							}
						}

						child.selected = b;
						__setChildrenSelected(child, b);
					}
				}
			}
		}

		/// <summary>
		/// This routine will set a node and it's children to this state.  this is the recursion.
		/// </summary>
		/// <param name="b">state</param>
		public override void selectAll(bool b)
		{
			// With no root nothing changes and the selection list is left as it was.
			if(root != null)
			{
				// The root is handled here, outside the child recursion, because the helper only
				// visits children of the node it is given.
				if(root.selected != b)
				{
					// this will get called when the root node is turned on or off, or 
					// all nodes are selected/ deselected
					if(root.selected == false)
					{
						// child is being made true, need to add the selection
						m_selection.addSelection(root.ID);
					}
					else
					{
						m_selection.values.Remove(root.ID);
					}
				}

				root.selected = b;
				__setChildrenSelected(root, b);
			}
		}

		/// <summary>
		/// A private method for finding the node in the dataset tree with the specified id.  
		/// Looks thru all of the nodes children until it finds the right one else returns null.
		/// </summary>
		/// <param name="node">subtree to look in</param>
		/// <param name="id">query id</param>
		/// <returns>ClassificationNode</returns>
		private ClassificationNode __findInChildren(ClassificationNode node, string id)
		{
			// Depth-first search by id; once a match is found deeper down, n stays non-null and
			// the remaining siblings are skipped.
			ClassificationNode n = null;

			if(node != null)
			{
				if(node.children != null)
				{
					foreach(ClassificationNode child in node.children)
					{
						if(n == null)
						{
							if(child.ID.Equals(id))
							{
								n = child;
								break;
							}
							n = __findInChildren(child, id);
						}

					}
				}
			}
			return n;
		}

		/// <summary>
		/// A private method for finding the node in the dataset tree with the specified id.  
		/// Looks the id up in the node dictionary.
		/// </summary>
		/// <param name="id">query node id</param>
		/// <returns>ClassificationNode</returns>
		private ClassificationNode __find(string id)
		{
			ClassificationNode node = null;
			// A null id or null root falls through to the throw, so callers always get either a
			// node or NodeNotFoundException, never null.
			if(id != null)
			{
				if(root != null)
				{
					// The cast assumes every node in the table is a CategoryNode; any other node
					// type would throw InvalidCastException here.
					CategoryNode cn = (CategoryNode)HDictionary[id];
					node = cn;
				}
			}

			if(node == null)
			{
				throw new NodeNotFoundException("ClassificationTree " + name + " - unable to find category: " + id);
			}
			return node;
		}
			 
		/// <summary>
		/// A public method for finding a category node in the tree with the specified id.  
		/// </summary>
		/// <param name="id">query node id</param>
		/// <returns>CategoryNode</returns>
		public CategoryNode findNode(string id)
		{
			return (CategoryNode)__find(id);
		}

		/// <summary>
		/// Determine if the node is a leaf node (i.e. it contains no children)
		/// </summary>
		/// <param name="id">id of category to look for</param>
		/// <returns>true if leaf node, otherwise false</returns>
		public bool isLeafNode(string id)
		{
			// Any failure, including an unknown id, is swallowed and reported as not a leaf.
			bool b = false;
			try
			{
				CategoryNode cn = findNode(id);
				if(cn != null)
				{
					// A null child list and an empty one both count as a leaf.
					if(cn.children == null || cn.children.Count == 0)
					{
						b = true;
					}
				}
			}
			catch{}

			return b;
		}

		/// <summary>
		/// Sets the proper state for the node with the given id.
		/// </summary>
		/// <param name="id">node id</param>
		/// <param name="selected">state</param>
		public override void setSelectedState(string id, bool selected)
		{
			if(id == null)
			{
				throw new ApplicationException("ClassificationTree.setSelectedState - null id passed in");
			}

			// An unknown id is ignored silently; only a null id is an error.
			try 
			{
				ClassificationNode node = __find(id);
				// Only the node's own flag changes; the selection list is not updated, unlike
				// selectAll.
				node.selected = selected;
			}
			catch(NodeNotFoundException)
			{
			}
		}

		/// <summary>
		/// Sets the proper visible state for the node with the given id.
		/// </summary>
		/// <param name="id">node id</param>
		/// <param name="visible">state</param>
		public override void setVisibleState(string id, bool visible)
		{
			if(id == null)
			{
				throw new ApplicationException("ClassificationTree.setVisibleState - null id passed in");
			}

			try 
			{
				ClassificationNode node = __find(id);
				node.visible = visible;
			}
			catch(NodeNotFoundException)
			{
			}
		}

		/// <summary>
		/// Recurse through node and its children and add to selection
		/// </summary>
		/// <param name="node">start node</param>
		private void __generateSelectionsForChildren(ClassificationNode node)
		{
			if(node != null)
			{
				if(node.children != null)
				{
					foreach(ClassificationNode child in node.children)
					{
						if(child.selected)
						{
							selection.addSelection(child.ID);
						}

						__generateSelectionsForChildren(child);
					}
				}
			}
		}

		/// <summary>
		/// Use this routine when you need to store the hashtable as XML.  It will recurse through
		/// all of the nodes which are selected and generate the selection hashtable so it can be written out as XML.
		/// </summary>
		public override void generateSelections()
		{
			// Rebuilds the selection list from the nodes' selected flags, so the flags are the
			// source of truth at this point.
			clearSelections();

			if(root != null)
			{
				if(root.selected)
				{
					selection.addSelection(root.ID);
				}
				__generateSelectionsForChildren(root);
			}
		}
		
		/// <summary>
		/// Recurse through node and its children and count selected
		/// </summary>
		/// <param name="node">start node</param>
		/// <param name="count">running count passed by reference</param>
		private void __getSelectedCountForChildren(ClassificationNode node, ref int count)
		{
			if(node != null)
			{
				if(node.children != null)
				{
					foreach(ClassificationNode child in node.children)
					{
						if(child.selected)
						{
							count++;
						}

						__getSelectedCountForChildren(child, ref count);
					}
				}
			}
		}

		/// <summary>
		/// Returns the count of the current selections
		/// </summary>
		/// <returns>count</returns>
		private int __getSelectedCount()
		{
			int count = 0;

			if(root != null)
			{
				if(root.selected)
				{
					count++;
				}
				__getSelectedCountForChildren(root, ref count);
			}

			return count;
		}

		/// <summary>
		/// Returns the count of the current selections
		/// </summary>
		/// <returns>count</returns>
		public override int countCurrentSelections()
		{
			// Once a selection list exists its count wins over the tree's flags, so the two can
			// disagree after setSelectedState.
			int count = 0;
			if(m_selection != null)
			{
				count = m_selection.values.Count;
			}
			else
			{
				count = __getSelectedCount();
			}

			return count;
		}

		/// <summary>
		/// Recurse through node and its children and count visible
		/// </summary>
		/// <param name="node">start node</param>
		/// <param name="count">running count passed by reference</param>
		private void __getVisibleCountForChildren(ClassificationNode node, ref int count)
		{
			if(node != null)
			{
				if(node.children != null)
				{
					foreach(ClassificationNode child in node.children)
					{
						if(child.visible)
						{
							count++;
						}

						__getVisibleCountForChildren(child, ref count);
					}
				}
			}
		}

		/// <summary>
		/// Returns the count of the visible nodes
		/// </summary>
		/// <returns>count</returns>
		private int __getVisibleCount()
		{
			int count = 0;

			if(root != null)
			{
				if(root.visible)
				{
					count++;
				}
				__getVisibleCountForChildren(root, ref count);
			}
			return count;
		}
			
		/// <summary>
		/// Returns the count of the visible nodes
		/// </summary>
		/// <returns>count</returns>
		public override int countVisible()
		{
			return __getVisibleCount();
		}
	
		/// <summary>
		/// Generates an element for the specified node and returns it.  Recursion is used to generate selections
		/// </summary>
		/// <param name="doc">XmlDocument which will own the element we return</param>
		/// <param name="node">start node</param>
		/// <param name="hasAddCol">flag to tell if the addcolX attribute was set</param>
		/// <returns></returns>
		private XmlElement __generateNodeElement(XmlDocument doc, 
			CategoryNode node, ref bool hasAddCol)
		{
			XmlElement nel = doc.CreateElement("node");
			nel.SetAttribute("name", node.Name);
			nel.SetAttribute("nodeID", node.ID);

			// Empty or null extra columns are left off; hasAddCol becomes true if any node in the
			// whole subtree writes one.
			if(node.add_col1 != null && node.add_col1.Length > 0)
			{
				nel.SetAttribute("addcol1", node.add_col1);
				hasAddCol = true;
			}
			if(node.add_col2 != null && node.add_col2.Length > 0)
			{
				nel.SetAttribute("addcol2", node.add_col2);
				hasAddCol = true;
			}
			if(node.add_col3 != null && node.add_col3.Length > 0)
			{
				nel.SetAttribute("addcol3", node.add_col3);
				hasAddCol = true;
			}

			if(node.children != null)
			{
				// Children that are not CategoryNode are dropped from the XML together with their
				// subtrees.
				foreach(ClassificationNode child in node.children)
				{
					// cast the child to a CategoryNode
					if(child is CategoryNode)
					{
						((XmlElement)nel).AppendChild(__generateNodeElement(doc, (CategoryNode)child, ref hasAddCol));
					}
				}
			}

			return nel;
		}

		/// <summary>
		/// This routine will generate an XML document for a classification
		/// </summary>
		/// <param name="databaseName">the name of the database</param>
		/// <returns>XMLDocument</returns>
		public override XmlDocument generateXML(string databaseName)
		{
			XmlDocument doc = new XmlDocument();
			bool hasAddCol = false;

			XmlElement eroot = doc.CreateElement("classification");
			if(name != null)
			{
				eroot.SetAttribute("name", name);
			}
			if(description != null)
			{
				eroot.SetAttribute("description", description);
			}
			// Appending "" turns ID into its string form whatever its type.
			eroot.SetAttribute("classificationID", ID + "");
			if(databaseName != null)
			{
				eroot.SetAttribute("databaseName", databaseName);
			}
			if(timestamp != null)
			{
				eroot.SetAttribute("timestamp", timestamp);
			}

			XmlElement troot = doc.CreateElement("tree");

			if(root != null)
			{
				if(root is CategoryNode)
				{
					XmlElement nel = __generateNodeElement(doc, (CategoryNode)root, ref hasAddCol);
					troot.AppendChild(nel);
				}
			}

			eroot.AppendChild(troot);

			// Set after the tree is built because hasAddCol is only known once every node has been
			// visited.
			if(hasAddCol)
			{
				eroot.SetAttribute("hasAddCol", "true");
			}

			doc.AppendChild(eroot);
			return doc;
		}

		/// <summary>
		/// Only the name is cleared; ids and flags stay so lookups by id and selection still work.
		/// </summary>
		private void __stripNodeAndItsChildren(ClassificationNode node)
		{
			node.Name = null;

			if(node.children != null)
			{
				foreach(ClassificationNode child in node.children)
				{
					__stripNodeAndItsChildren(child);
				}
			}
		}

		/// <summary>
		/// Strip out all nonvital data to conserve memory and speed up the .NET serialization/ deserialization process
		/// </summary>
		public override void Strip()
		{
			// Repeat calls are no-ops once stripped.
			if(__stripped) return;

			if(root != null)
			{
				__stripNodeAndItsChildren(root);
			}

			__stripped = true;
		}

		/// <summary>
		/// Clone the object
		/// </summary>
		/// <returns></returns>
		public object Clone()
		{
			// Only the nodes are cloned; id_dict and the compressed XML buffers are shared with
			// this instance by reference, and the selection and lookup tables are not carried
			// over.
			ClassificationTree ct = new ClassificationTree();

			ct.name = name;
			ct.description = description;
			ct.ID = ID;
			ct.id_dict = id_dict;
			ct.timestamp = timestamp;
			ct.byteCompressedXML = byteCompressedXML;
			ct.byteCompressedXML3 = byteCompressedXML3;
			ct.OriginalSize = OriginalSize;
			ct.FileName = FileName;

			if(root != null)
			{
				CategoryNode cn = (CategoryNode)((CategoryNode)root).Clone();
				ct.root = cn;
			}

			return ct;

		}

		/// <summary>
		/// Add node and children to list passed by reference in ArrayList.  results can then be converted to hashtable.
		/// </summary>
		/// <param name="list">ArrayList being built</param>
		/// <param name="node">start node</param>
		private void __addNodeAndItsChildrenToList(ArrayList list, ClassificationNode node)
		{
			if(node != null)
			{
				list.Add(node);

				if(node.children != null)
				{
					foreach(ClassificationNode n in node.children)
					{
						__addNodeAndItsChildrenToList(list, n);
					}
				}
			}
		}
	
		[XmlIgnore]
		public override Hashtable HDictionary
		{
			get
			{
				if(m_hdictionary == null)
				{
					m_hdictionary = new Hashtable();
					ArrayList list = new ArrayList();
					// With a null root the null is dequeued and reading its ID throws
					// NullReferenceException.
					list.Add(root);

					while(list.Count != 0)
					{
						// Breadth-first walk; on duplicate ids the node visited later replaces the
						// earlier one.
						ClassificationNode parent = (ClassificationNode)list[0];
						list.RemoveAt(0);
						m_hdictionary[parent.ID] = parent;
						if(parent.children != null)
						{
							list.AddRange(parent.children);
						}
					}
				}
				return m_hdictionary;
			}
		}

		[XmlIgnore]
		public override Hashtable HDictionaryByName
		{
			get
			{
				if(m_hdictionaryByName == null)
				{
					m_hdictionaryByName = new Hashtable();
					ArrayList list = new ArrayList();
					list.Add(root);

					while(list.Count != 0)
					{
						ClassificationNode parent = (ClassificationNode)list[0];
						list.RemoveAt(0);
						// Names need not be unique, so a later node with the same name replaces an
						// earlier one; a stripped tree has null names and the Hashtable indexer
						// throws on a null key.
						m_hdictionaryByName[parent.Name] = parent;
						if(parent.children != null)
						{
							list.AddRange(parent.children);
						}
					}
				}
				return m_hdictionaryByName;
			}
		}

		[XmlIgnore]
		public override Hashtable HDictionaryByMemDbId
		{
			get
			{
				if(m_hdictionaryByMemDbId == null)
				{
					m_hdictionaryByMemDbId = new Hashtable();
					ArrayList list = new ArrayList();
					list.Add(root);

					while(list.Count != 0)
					{
						ClassificationNode parent = (ClassificationNode)list[0];
						list.RemoveAt(0);
						// key is stored as uint so it matches the type of key used to retrieve members
						m_hdictionaryByMemDbId[(uint)(parent.MemDb_Id)] = parent;
						if(parent.children != null)
						{
							list.AddRange(parent.children);
						}
					}
				}
				return m_hdictionaryByMemDbId;
			}
		}
		[XmlIgnore]
		public override Hashtable HDictionaryByDS2KCode
		{
			get
			{
				if(m_hdictionaryByDS2KCode == null)
				{
					m_hdictionaryByDS2KCode = new Hashtable();
					ArrayList list = new ArrayList();
					list.Add(root);

					while(list.Count != 0)
					{
						ClassificationNode parent = (ClassificationNode)list[0];
						list.RemoveAt(0);
						// A repeated code leaves only the last node visited with that code; nodes without a
						// code are left out.
						if(parent.DS2KCode != null)
							m_hdictionaryByDS2KCode[parent.DS2KCode] = parent;
						if(parent.children != null)
						{
							list.AddRange(parent.children);
						}
					}
				}
				return m_hdictionaryByDS2KCode;
			}
		}
	}
}
