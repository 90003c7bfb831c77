/*
 * Wraps a DateTime as a series date, comparing exactly with other timestamps and through
 * CalendarDate otherwise; period conversions go through its calendar date.
 */
using System;

namespace LANBEFEN.Timeseries.Utility
{
    /// <summary>
    /// A point in time, such as a series' last update.
    /// </summary>
    [Serializable]
    public class Timestamp : TimeseriesDate
    {
        private DateTime m_timestamp;

        public Timestamp() { }

        public Timestamp(DateTime timestamp) { m_timestamp = timestamp; }

        public DateTime timestamp { get { return m_timestamp; } set { m_timestamp = value; } }

        /// <summary>
        /// A default DateTime, as left by the parameterless constructor, counts as unset.
        /// </summary>
        public override bool isValid() { return m_timestamp != DateTime.MinValue; }

        /// <summary>
        /// Two timestamps compare to the tick, time of day included; any other kind of date goes
        /// through CalendarDate.Compare.
        /// </summary>
        public override bool isEarlierThan(TimeseriesDate otherDate) { return otherDate is Timestamp ? m_timestamp < ((Timestamp)otherDate).timestamp : CalendarDate.Compare(this, otherDate) < 0; }
        public override bool isLaterThan(TimeseriesDate otherDate) { return otherDate is Timestamp ? m_timestamp > ((Timestamp)otherDate).timestamp : CalendarDate.Compare(this, otherDate) > 0; }
        public override bool isSameAs(TimeseriesDate otherDate) { return otherDate is Timestamp ? m_timestamp == ((Timestamp)otherDate).timestamp : CalendarDate.Compare(this, otherDate) == 0; }

        public override int offsetOf(TimeseriesDate otherDate, Frequency frequency) { return CalendarDate.Offset(this, otherDate, frequency); }

        public override TimeseriesDate copy() { return new Timestamp(m_timestamp); }

        /// <summary>
        /// The period is the one that holds the timestamp's calendar date.
        /// </summary>
        public override PeriodicDate toPeriodicDate(Frequency frequency) { return new PeriodicDate(frequency, toCalendarDate()); }

        public override CalendarDate toCalendarDate() { return new CalendarDate(m_timestamp); }

        /// <summary>
        /// The sortable ISO 8601 pattern: the date, a T, then the time to the second.
        /// </summary>
        public override string ToString() { return m_timestamp.ToString("s"); }
    }
}
