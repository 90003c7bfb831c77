namespace LANBEFEN.BaseClasses.DIClient
{
	/// <summary>
	/// Sets if an object should be cached or not.
	/// </summary>
	public enum CachedObjectType
	{
		/// <summary>
		/// Explicit values keep the numbers stable if members are reordered.
		/// </summary>
		Unspecified		=0,
		Classification	=1,
		// The name the browser's cache uses for a classification.
		eClassificationObject = Classification,
	}


}
