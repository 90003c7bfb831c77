namespace MisaTro.DataInsight.LocalStorage
{
	/// <summary>
	/// Data types for attributes= boolean, datetime, double, integer, string
	/// </summary>
	public enum AttributeDatatypes
	{
		/// <summary>
		/// Numbering starts at 1, so a zero value matches no data type.
		/// </summary>
		integerType = 1,
		stringType = 2,
		datetimeType = 3,
		boolType = 4,
		doubleType = 5,
	}
}
