/*
 * Holds a date as an offset of Number units from another date and turns it into a calendar date
 * with DateTime arithmetic. With no base date, toCalendarDate anchors the offset at today. Every
 * comparison, period offset and conversion goes through that, so the same span resolves to a later
 * date on each later day it is read.
 */
using System;

namespace LANBEFEN.Timeseries.Utility
{
    /// <summary>
    /// A date relative to another: Number units after it (before it when Number is negative).
    /// On its own it is taken relative to today.
    /// </summary>
    [Serializable]
    public class DateSpan : TimeseriesDate
    {
        public enum TimeUnits { Unspecified, Periods, Days, Weeks, Months, Quarters, Years }

        private TimeUnits m_units = TimeUnits.Unspecified;
        private int m_number;

        public DateSpan() { }

        public DateSpan(TimeUnits units, int number)
        {
            m_units = units;
            m_number = number;
        }

        public TimeUnits Units { get { return m_units; } set { m_units = value; } }
        public int Number { get { return m_number; } set { m_number = value; } }

        /// <summary>
        /// The date Number units from the given one. Periods count as years, as the collection's
        /// span trimming takes them.
        /// </summary>
        public CalendarDate CalculateDate(CalendarDate date)
        {
            DateTime d = date.toDateTime();
            // Unspecified units match no case, so the date comes back unchanged. Months and
            // quarters use AddMonths, which clamps to the month's end: -1 Quarters from 2020-05-31
            // gives 2020-02-29.
            switch (m_units)
            {
                case TimeUnits.Days: d = d.AddDays(m_number); break;
                case TimeUnits.Weeks: d = d.AddDays(7 * m_number); break;
                case TimeUnits.Months: d = d.AddMonths(m_number); break;
                case TimeUnits.Quarters: d = d.AddMonths(3 * m_number); break;
                case TimeUnits.Periods:
                case TimeUnits.Years: d = d.AddYears(m_number); break;
            }
            return new CalendarDate(d);
        }

        /// <summary>
        /// Only the units are checked; any Number, zero included, passes.
        /// </summary>
        public override bool isValid() { return m_units != TimeUnits.Unspecified; }

        /// <summary>
        /// Compares the span's date as of today with the other date's calendar date.
        /// </summary>
        public override bool isEarlierThan(TimeseriesDate otherDate) { return CalendarDate.Compare(this, otherDate) < 0; }
        public override bool isLaterThan(TimeseriesDate otherDate) { return CalendarDate.Compare(this, otherDate) > 0; }
        public override bool isSameAs(TimeseriesDate otherDate) { return CalendarDate.Compare(this, otherDate) == 0; }

        public override int offsetOf(TimeseriesDate otherDate, Frequency frequency) { return CalendarDate.Offset(this, otherDate, frequency); }

        public override TimeseriesDate copy() { return new DateSpan(m_units, m_number); }

        public override PeriodicDate toPeriodicDate(Frequency frequency) { return new PeriodicDate(frequency, toCalendarDate()); }

        public override CalendarDate toCalendarDate() { return CalculateDate(new CalendarDate(DateTime.Today)); }

        /// <summary>
        /// Prints the number, then the unit name, as in "-2 Years".
        /// </summary>
        public override string ToString() { return m_number + " " + m_units; }
    }
}
