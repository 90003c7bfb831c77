using System;

namespace LANBEFEN.Persistence.Search
{
	/// <summary>
	/// A class used as part of the paging mechanism of the search interface
	/// </summary>
	[Serializable()]
	public class PagingControl
	{
		private ulong m_id;
		private PagingAction m_action;
		private PagingResults m_results;
		private ulong m_first;
		private ulong m_size;
		/// <summary>
		/// The constructor assigns true again, so both paths give the same default.
		/// </summary>
		private bool m_clear = true;

		public PagingControl()
		{
			m_id = 0;
			m_action = PagingAction.NewSearch;
			m_results = PagingResults.Full;
			m_first = 0;
			// Zero is the default size; this class gives it no other meaning.
			m_size = 0;
			m_clear = true;
		}

		/// <summary>
		/// Types of paging arguments
		/// </summary>
		public enum PagingAction
		{
			/// <summary>
			/// NewSearch is 0, so an unset action reads as a new search.
			/// </summary>
			NewSearch	= 0,
			ResumeSearch = 1
		};

		/// <summary>
		/// Types of paging results
		/// </summary>
		public enum PagingResults
		{
			Full		= 0,
			Partial		= 1,
			None		= 2
		};

		/// <summary>
		/// Gets and sets the search id
		/// </summary>
		public ulong Id
		{
			get { return m_id; }
			set { m_id = value; }
		}

		/// <summary>
		/// Gets and sets the action for the search
		/// </summary>
		public PagingAction Action
		{
			get { return m_action; }
			set { m_action = value; }
		}

		/// <summary>
		/// Gets or sets the type of results found
		/// </summary>
		public PagingResults Results
		{
			get { return m_results; }
			set { m_results = value; }
		}

		/// <summary>
		/// Gets and sets the index of the first result to return
		/// </summary>
		public ulong First
		{
			get{ return m_first; }
			set { m_first = value; }
		}

		/// <summary>
		/// Gets and sets the number of results to return
		/// </summary>
		public ulong Size
		{
			get { return m_size; }
			set { m_size = value; }
		}

		/// <summary>
		/// Defaults to true.
		/// </summary>
		public bool Clear
		{
			get { return m_clear; }
			set { m_clear = value; }
		}
	}
}
