namespace ZALVINOR.Diagnostics
{
	/// <summary>
	/// Event log categories used by DI Heartbeat.
	/// </summary>
	public enum EventLogCategories :int
	{
		/// <summary>
		/// Category numbers are written to the event log, so they must stay fixed.
		/// </summary>
		InitializationTermination	= 1,
		AuthorizationSecurity		= 2,
		Debug						= 3,
		Performance					= 4
	}

	/// <summary>
	/// Event log message types used by DI Heartbeat.
	/// </summary>

	public enum EventLogMessages
	{
		/// <summary>
		/// Message ids start at 5 and do not overlap the category numbers.
		/// </summary>
		Error	= 5,
		Success	= 6
	}
}
