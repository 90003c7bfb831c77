using System;
using System.Collections;
using System.Xml.Serialization;

namespace LANBEFEN.Persistence.Navigation
{
	///	<summary>
	///	Graph object information for FAVORITES storing
	///	</summary>
	[Serializable()]
	[XmlInclude(typeof(GraphEntry))]
	public class FavoritesGraphsNode : FavoritesNode
	{
		/// <summary>
		/// An ArrayList of GraphEntry objects. XmlInclude on the class lets the serializer write
		/// them as untyped list items.
		/// </summary>
		ArrayList m_items;	// holds leftover graph GraphEntry objects w/o Favorites ID's

		public ArrayList Items
		{
			set { m_items = value; }
			get { return m_items; }
		}

		void default_initialization()
		{
			// Runs after the base constructor, so every constructor leaves Items as an empty list
			// rather than null.
			m_items			= new ArrayList();
		}

		/// <summary>
		/// Default Constructor
		/// </summary>
		public FavoritesGraphsNode()
		{
			default_initialization();
		}

		/// <summary>
		/// 3-arg Constructor
		/// </summary>
		/// <param name="id"></param>
		/// <param name="name"></param>
		public FavoritesGraphsNode( Int64 internalId, int id, string name )
			: base( internalId, id, name )
		{
			default_initialization();
		}

		/// <summary>
		/// 4-arg constructor
		/// </summary>
		/// <param name="id"></param>
		/// <param name="name"></param>
        /// <param name="parent"></param>
		public FavoritesGraphsNode( Int64 internalId, int id, string name, int parent )
            : base( internalId, id, name, parent )
		{
			default_initialization();
		}
	}

	/// <summary>
	/// Graph Entries
	/// </summary>
	[Serializable()]
	public class GraphEntry
	{
		/// <summary>
		/// Defaults to 0 when not set through the constructor.
		/// </summary>
		int m_id;			// graph's unique ID in Server graph's dir
		string m_name;		// graph's name
		string m_filename;	// graph's filename

		public int	  Id
		{
			set    { m_id = value; }
			get    { return m_id; }
		}
		
		public string Name
		{
			set    { m_name = value; }
			get    { return m_name; }
		}
		
		public string Filename
		{
			set    { m_filename = value; }
			get    { return m_filename; }
		}	

		void default_initialization()
		{
			m_id		= 0;
			m_name		= "";
			m_filename	= "";
		}

		/// <summary>
		/// default constructor
		/// </summary>
		public GraphEntry()
		{
			default_initialization();
		}

		/// <summary>
		/// 3-arg constructor
		/// </summary>
		/// <param name="id"></param>
		/// <param name="name"></param>
		/// <param name="filename"></param>
		public GraphEntry(int _id, string _name, string _filename)
		{
			default_initialization();
			m_id		= _id;
			m_name		= _name;
			m_filename	= _filename;
		}

	}
}
