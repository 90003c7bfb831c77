namespace LANBEFEN.Timeseries
{
	/// <summary>
	/// Identifies the database from which the timeseries data derives.
	/// </summary>
	public enum DataSources
	{
		/// <summary>
		/// Values are fixed numbers and may be stored or sent, so existing members must keep them.
		/// </summary>
		Unspecified = 0,
		Magellan = 1,
		SecuritiesInsight = 2,
		Calculated = 3,
	}
}
