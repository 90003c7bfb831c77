/*
 * Plain holder for a press release's id, source id and name.
 */
namespace LANBEFEN.Persistence.Navigation
{
	public class PressRelease
	{
		int m_id = -1;
		string m_sourceId;
		string m_name;
		
		/// <summary>
		/// The id starts at -1, and both strings start as null.
		/// </summary>
		void default_initialization() 
		{
			m_id = -1;
			m_sourceId = null;
			m_name = null;
		}

		public PressRelease()
		{
			default_initialization();
		}

		public int id 
		{
			set { m_id = value; }
			get { return m_id; }
		}

		public string sourceId
		{
			set { m_sourceId = value; }
			get { return m_sourceId; }
		}

		public string name
		{
			set { m_name = value; }
			get { return m_name; }
		}
	}
}
