using System;

namespace LANBEFEN.Persistence.Navigation
{

	/// <summary>
	/// This class identifies the preselections 
	/// where a category has been selected before creating
	/// the navigation object pass to it.
	/// </summary>
	[Serializable]
	public class Preselection : ICloneable
	{
		/// <summary>
		/// -1 marks a preselection made without a classification id, as built by the parameterless
		/// constructor.
		/// </summary>
		public int ClassificationId=-1;
		/// <summary>
		/// Holds IdPreselection items only; Clone casts each entry and throws InvalidCastException
		/// on any other type.
		/// </summary>
		public System.Collections.ArrayList  IDList = new System.Collections.ArrayList();

		public Preselection(){}
		public Preselection(int id){ClassificationId = id;}

		/// <summary>
		/// Deep copy: each IdPreselection is cloned, so edits to the copy's list never reach this
		/// instance.
		/// </summary>
		public Object Clone()
		{
			Preselection preselToReturn= new Preselection((int)ClassificationId);

			// A null or empty IDList yields a clone with a fresh, empty list rather than null.
			if(IDList!=null && IDList.Count >0)
			{
				foreach( IdPreselection idpr in IDList)
				{
					preselToReturn.IDList.Add((IdPreselection)idpr.Clone());
				}
			}
			return preselToReturn;
		}
	}
	/// <summary>
	/// VisibleNode objects are plain versions of ClassificationNodes.
	/// </summary>

	[Serializable]
	public class VisibleNode
	{
		/// <summary>
		/// State is kept beside the id so a tree can be restored with nodes expanded or collapsed
		/// as before.
		/// </summary>
		public LANBEFEN.Persistence.Navigation.ClassificationNode.NodeState state;
		public string id = "";
		public VisibleNode(){}
		public VisibleNode(string id, ClassificationNode.NodeState state)
		{
			this.id    = id;
			this.state = state;
		}
	}

	/// <summary>
	/// Holds VisibleNode objects as an array so that they can be serialized.
	/// </summary>
	[Serializable]
	public class VisibleNodes
	{
		/// <summary>
		/// An array is used because serializers handle it, unlike the non-generic collections; null
		/// when nothing was set.
		/// </summary>
		public VisibleNode[] nodes;
		public VisibleNodes(){}
	}
}
