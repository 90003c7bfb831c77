using System;
using LANBEFEN.Timeseries;

namespace LANBEFEN.Timeseries.Utility
{
	/// <summary>
	/// Summary description for TodaySpan.
	/// </summary>
	/// 
	[Serializable()]
	public class TodaySpan : CalendarDate
	{
		/// <summary>
		/// Optional offset applied to today's date; null means the value is today itself.
		/// </summary>
		DateSpan m_span;
		
		/// <summary>
		/// Default Constructor
		/// </summary>
		public TodaySpan()
		{
			// Captured at construction, so the date is fixed when the object is built rather than
			// when it is converted.
			fromDateTime(DateTime.Now);
		}
	
		/// <summary>
		/// A more complete constructor that takes a DateSpan as argument.
		/// </summary>
		/// <param name="span"></param>
		public TodaySpan(DateSpan span)
		{
			fromDateTime(DateTime.Now);
			this.datespan = span;
		}
	

	//////////////////////////////////////////
	/// Static Methods             ///
	//////////////////////////////////////////
	#region Static Methods


	/// <summary>
	/// Static method used to get the Type of the TodaySpan class
	/// </summary>
	/// <returns></returns>
	public static System.Type getObjectType()
	{
		// Builds a throwaway instance, which also reads the current time, just to obtain the
		// runtime type.
		return (new TodaySpan()).GetType();
	}

	#endregion

	/// <summary>
	/// A method to return a copy of the TodaySpan object.
	/// </summary>
	/// <returns></returns>
	public override TimeseriesDate copy()
	{
		// The new instance picks up the current date, but the three fields below overwrite it with
		// this object's values.
		TodaySpan retDate = new TodaySpan();
		
		retDate.year  = this.year;
		retDate.month = this.month;
		retDate.day   = this.day;
		if (this.datespan != null)
		{
			// Deep copy so the two objects never share one span; a null span stays null in the
			// copy.
			retDate.datespan = (DateSpan)this.datespan.copy();
		}
		return retDate;
	}

	/// <summary>
	/// A property to get and set the DateSpan of the TodaySpan
	/// </summary>
	public DateSpan datespan
	{
		get
		{
			return m_span;
		}
		set
		{
			m_span = value;
		}
	}

	public CalendarDate CalculateDate()
	{
		// Must call the base conversion explicitly, since toCalendarDate is overridden here and
		// calling it would recurse.
		CalendarDate calDate = base.toCalendarDate();

		if (datespan != null)
		{
			// With no span the result is just the stored date.
			calDate = datespan.CalculateDate(calDate);
		}

		return calDate;
	}

	/// <summary>
	/// Converts the TodaySpan to a CalendarDate.  Uses the DateSpan of the TodaySpan to calculate the end result.
	/// </summary>
	/// <returns></returns>
	public override CalendarDate toCalendarDate()
	{
			return CalculateDate();
	}

	
	/// <summary>
	/// String representation of the TodaySpan
	/// </summary>
	/// <returns></returns>
	public override string ToString()
	{
		if (m_span == null)
		{
			return base.ToString();
		}
		// A missing span prints as the plain date, with no trailing "+".
		return base.ToString() + "+" + m_span.ToString();
	}
	}
}
