namespace ZALVINOR.PressReleaseTables
{
	/// <summary>
	/// Status of the object ID
	/// </summary>
	public enum FavoritesObjectStatus
	{
		/// <summary>
		/// The object ID has not been verified.
		/// </summary>
		Unspecified = 0, 

		/// <summary>
		/// The object ID does exist.
		/// </summary>
		Exists,

		/// <summary>
		/// The object ID does exist, but the user doesn't have access to it.
		/// </summary>
		ExistsNoAccess,

		/// <summary>
		/// The object ID doesn't exist.
		/// </summary>
		DoesNotExist
	}
}
