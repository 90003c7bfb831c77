namespace LANBEFEN.Application
{
	/// <summary>
	/// DateUnits describes how to interpret a value
	/// that measures the duration of a date range.
	/// The raw value always contains the integer
	/// number of the unit.  For example, if DateUnits
	/// is Quarters, the raw date range value gives the
	/// number of quarters.
	/// </summary>
	public enum DateUnits 
	{
		/// <summary>
		/// Observations counts data points rather than calendar time, so its span depends on the
		/// series frequency.
		/// </summary>
		Observations,
		Years,
		/// <summary>
		/// Example: Quarters with a raw value of 8 means a range of two years.
		/// </summary>
		Quarters, 
		Months,
		Weeks,
		Days,
	}

	/// <summary>
	/// EndDateOption describes the meaning of the end
	/// date of a range of dates.
	/// </summary>
	public enum EndDateOption 
	{
		Unspecified,
		CalendarDate,
		/// <summary>
		/// Last ties the end to the latest available observation, while Today ties it to the
		/// current date.
		/// </summary>
		Last,
		Today,
	}


	/// <summary>
	/// ExcelFormat specifies whether an Excel series should be
	/// displayed in the plain format or the fancy format.  Note
	/// that the Excel symbols must already exist somewhere in the
	/// workbook, so no formatting occurs leading up to, following,
	/// or in-between the Excel symbols.
	/// </summary>
	public enum ExcelFormat 
	{
		Plain,
		Fancy,
	}


	/// <summary>
	/// StartDateOption describes the meaning of the start
	/// date of a range of dates.
	/// </summary>
	public enum StartDateOption 
	{
		Unspecified,
		CalendarDate,
		First,
		/// <summary>
		/// NumberOfPeriods takes the start by counting back from the end, in the units set by
		/// DateUnits.
		/// </summary>
		NumberOfPeriods,
	}


	/// <summary>
	/// Orientation specifies whether a screen, document,
	/// or list is measured horizontally (x-axis) or
	/// vertically (y-axis).
	/// </summary>
	public enum Orientation 
	{
		Horizontal,
		Vertical,
	}
}
