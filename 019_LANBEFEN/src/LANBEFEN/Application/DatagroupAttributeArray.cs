using System;
using System.Collections;

namespace LANBEFEN.Application
{
	/// <summary>
	/// Holds an id and a list of datagroup attributes.
	/// </summary>
	[Serializable]
	public class DatagroupAttributeArray
	{
		/// <summary>
		/// Holds -1 until an id is assigned.
		/// </summary>
		public int id = -1 ; 
		public ArrayList list = new ArrayList();
		public DatagroupAttributeArray(){}
	}
}
