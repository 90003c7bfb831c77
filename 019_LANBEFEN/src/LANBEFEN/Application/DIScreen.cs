using System;

namespace LANBEFEN.Application
{
	/// <summary>
	/// Holds a screen and whether it is visible.
	/// </summary>
	[Serializable]
	public class DIScreen
	{
		public UserProfile.DIScreenNames Screen;
		/// <summary>
		/// Screens are visible unless switched off.
		/// </summary>
		public bool visible = true;

		public DIScreen()
		{
		}
	}
}
