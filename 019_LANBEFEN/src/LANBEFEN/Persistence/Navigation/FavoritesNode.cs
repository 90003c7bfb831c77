using System;
using System.Collections;
using System.Xml.Serialization;

namespace LANBEFEN.Persistence.Navigation
{
	///	<summary>
	///	This class defines a FAVORITES node and encapsulates the data a node contains
	///	</summary>
	[Serializable()]
    [XmlInclude(typeof(FavoritesSeriesNode))]
    [XmlInclude(typeof(FavoritesTableNode))]
	public class FavoritesNode
	{
		/// <summary>
		/// Not reset in default_initialization; it is set only by the constructors that take
		/// internalId, or through the property.
		/// </summary>
		private Int64	m_internalId;
		private int m_id;
		private string m_name;
		private SortedList	m_children;
		private int	m_ParentId;
		private bool m_HasContents;
		private int	m_Count;
        private bool m_IsIndex;     // only used for leaf series nodes
        /// <summary>
        /// Kept for all node types, but only meaningful inside the shared container.
        /// </summary>
        private bool m_IsShared;           // only applicable while navigating FAVORITES SHARED container, ignored elsewhere

		// For Hierarchical deserialization - thatis a sorted list serialized as a sequence of nodes.
		public int order;

		void default_initialization()
		{
			m_id			= 0;
			m_name			= null;
			m_children		= new SortedList();
			m_ParentId		= 0;
			m_HasContents	= false;
			m_Count			= 0;
            m_IsIndex       = false;
            m_IsShared      = false;
		}

		/// <summary>
		/// Default Constructor
		/// </summary>
		public FavoritesNode()
		{
			default_initialization();
		}

		/// <summary>
		/// 3-arg Constructor
		/// </summary>
		/// <param name="id"></param>
		/// <param name="name"></param>
		public FavoritesNode( Int64 internalId, int id, string name )
		{
			default_initialization();
			m_internalId = internalId;
			Id			 = id;
			Name  		 = name;
		}

		/// <summary>
		/// 4-arg constructor
		/// </summary>
		/// <param name="id"></param>
		/// <param name="name"></param>
        /// <param name="parent"></param>
		public FavoritesNode( Int64 internalId, int id, string name, int parent )
		{
			default_initialization();
			m_internalId = internalId;
			Id			 = id;
			Name  		 = name;
            ParentId     = parent;
		}

		/// <summary>
		/// Attribute: internal Id
		/// </summary>
		public Int64 InternalId
		{
			set    { m_internalId = value; }
			get    { return m_internalId; }
		}

		/// <summary>
		/// Attribute: id
		/// </summary>
		public int Id
		{
			set    { m_id = value; }
			get    { return m_id; }
		}

		/// <summary>
		/// Attribute: name
		/// </summary>
		public string Name
		{
			set    { m_name = value; }
			get    { return m_name; }
		}

		/// <summary>
		/// Attribute: children
		/// </summary>
		[XmlIgnoreAttribute()]
		public SortedList Children
		{
			// Values are FavoritesNode objects keyed by int order; xmlChildren casts on both sides
			// and fails on any other type.
			set    { m_children = value; }
			get    { return m_children; }
		}

		/// <summary>
		/// Sublimation for XML serialization of children.
		/// </summary>
		public FavoritesNode[] xmlChildren
		{
			// Throws on a null array. Duplicate order values make SortedList.Add throw, so every
			// child's order must be unique.
			set {
				m_children = new SortedList(value.Length);
				foreach (FavoritesNode o in value) {
					m_children.Add(o.order,o);
				}
			}
			get {
				// Writes each key into its node's order before copying, so the values come out in
				// ascending key order and can be rebuilt by the setter.
				foreach (int p in m_children.Keys) {
					((FavoritesNode)(m_children[p])).order = p;
				}
				FavoritesNode[] a = new FavoritesNode[m_children.Values.Count];
				m_children.Values.CopyTo(a, 0);
				return a;
			}
		}

		/// <summary>
		/// Attribute: parentID
		/// </summary>
		public int ParentId
		{
			set    { m_ParentId = value; }
			get    { return m_ParentId; }
		}

		/// <summary>
		/// Attribute: hasContents
		/// </summary>
		public bool HasContents
		{
			set    { m_HasContents = value; }
			get    { return m_HasContents; }
		}
		
		/// <summary>
		/// Attribute: count
		/// </summary>
		public int Count
		{
			set    { m_Count = value; }
			get    { return m_Count; }
		}

        /// <summary>
        /// Attribute: IsIndex
        /// </summary>
        public bool IsIndex
        {
            set { m_IsIndex = value; }
            get { return m_IsIndex; }
        }

        public bool IsShared
        {
            set { m_IsShared = value; }
            get { return m_IsShared; }
        }
    }

	/// <summary>
	/// FAVORITES Table
	/// </summary>
	[Serializable()]
	public class FavoritesTableNode : FavoritesNode
	{
		/// <summary>
		/// Hides the base method of the same name. The base constructor has already run the base
		/// initialisation, and this one adds nothing.
		/// </summary>
		void default_initialization()
		{
		}
    
		/// <summary>
		/// default constructor
		/// </summary>
		public FavoritesTableNode()
		{
			default_initialization();
		}

		/// <summary>
		/// 3-arg constructor
		/// </summary>
		/// <param name="id"></param>
		/// <param name="name"></param>
		public FavoritesTableNode( Int64 internalId, int id, string name )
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
		public FavoritesTableNode( Int64 internalId, int id, string name, int parent )
            : base( internalId, id, name, parent )
		{
			default_initialization();
		}
	}

	/// <summary>
	/// FAVORITES Series
	/// </summary>
	[Serializable()]
	public class FavoritesSeriesNode : FavoritesNode
	{
		/// <summary>
		/// Like the table node, this adds nothing to what the base class initialised.
		/// </summary>
		void default_initialization()
		{
		}
    
		/// <summary>
		/// Default Constructor
		/// </summary>
		public FavoritesSeriesNode()
		{
			default_initialization();
		}

		/// <summary>
		/// 3-arg constructor
		/// </summary>
		/// <param name="id"></param>
		/// <param name="name"></param>
		public FavoritesSeriesNode( Int64 internalId, int id, string name )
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
		public FavoritesSeriesNode( Int64 internalId, int id, string name, int parent )
            : base( internalId, id, name, parent )
		{
			default_initialization();
		}

		/// <summary>
		/// 5-arg constructor
		/// </summary>
		/// <param name="id"></param>
		/// <param name="name"></param>
        /// <param name="parent"></param>
        /// <param name="is_Index"></param>
		public FavoritesSeriesNode( Int64 internalId, int id, string name, int parent, bool is_Index )
            : base( internalId, id, name, parent )
		{
			default_initialization();

            IsIndex = is_Index;
		}

        /// <summary>
        /// 6-arg constructor
        /// </summary>
        /// <param name="id"></param>
        /// <param name="name"></param>
        /// <param name="parent"></param>
        /// <param name="is_Index"></param>
        public FavoritesSeriesNode(Int64 internalId, int id, string name, int parent, bool is_Index, bool is_Shared)
            : base(internalId, id, name, parent)
        {
            default_initialization();

            IsIndex = is_Index;
            IsShared = is_Shared;
        }
	}
		
}
