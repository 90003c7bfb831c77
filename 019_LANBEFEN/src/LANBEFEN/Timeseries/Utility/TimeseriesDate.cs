using System;
using System.Xml.Serialization;

namespace LANBEFEN.Timeseries.Utility
{
	/// <summary>
	/// Provides a general date class for time series functions.
	/// </summary>
    /// <remarks>
    /// Abstract base class for all date classes in the timeseries framework.
    /// </remarks>
    [Serializable]
    [XmlInclude(typeof(NumberOfPeriodsDate))]
    [XmlInclude(typeof(PeriodicDate))]
    [XmlInclude(typeof(CalendarDate))]
    [XmlInclude(typeof(CalendarCurrentDate))]
    [XmlInclude(typeof(TodaySpan))]
    [XmlInclude(typeof(DateSpan))]
    [XmlInclude(typeof(Timestamp))]
    public abstract class TimeseriesDate
    {
        public TimeseriesDate() { }

        public abstract Boolean isValid();

        /// <summary>
        /// isEarlierThan, isLaterThan and isSameAs are separate abstract members, so each subclass
        /// must keep the three consistent with one another.
        /// </summary>
        public abstract Boolean isEarlierThan(TimeseriesDate otherDate);

        public abstract Boolean isLaterThan(TimeseriesDate otherDate);

        public abstract Boolean isSameAs(TimeseriesDate otherDate);

        /// <summary>
        /// Calculate the offset of this date from a 'base' time horizon date.
        /// </summary>
        /// <param name="otherDate"> interpreted as 'base' time horizon date</param>
        /// <param name="frequency"> used for time period considerations</param>
        /// <returns> number of periods negative if other date preceeds this date </returns>
        public abstract int offsetOf(TimeseriesDate otherDate, Frequency frequency);

        /// <summary>
        /// Return a copy of the time series date.
        /// This is required to insure that things are object based,
        /// not reference based.
        /// </summary>
        /// <returns> a copy of this date </returns>
        public abstract TimeseriesDate copy();

        /// <summary>
        /// Convert this date to a periodic date (based on natural period).
        /// </summary>
        public abstract PeriodicDate toPeriodicDate(Frequency frequency);

        /// <summary>
        /// Convert this date to a CalendarDate (based on natural period).
        /// </summary>
        public abstract CalendarDate toCalendarDate();

        /// <summary>
        /// Object type of the date; not defined at this level.
        /// </summary>
        /// <returns> null </returns>
        public static System.Type getObjectType() {
        	return (null);
        }
    }
}
