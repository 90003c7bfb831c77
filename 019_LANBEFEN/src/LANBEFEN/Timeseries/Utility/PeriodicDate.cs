/*
 * Names a period of a frequency by its year and its number within that year. Every conversion and
 * move goes through the frequency's running index, using Frequency.Index for day to index and
 * Frequency.DateOf for index to date. The year of DateOf's date decides which year a period counts
 * in.
 */
using System;

namespace LANBEFEN.Timeseries.Utility
{
    /// <summary>
    /// A period of a frequency: the year and the period's number in that year, from 1. A period
    /// belongs to the year of its date (see Frequency.DateOf).
    /// </summary>
    [Serializable]
    public class PeriodicDate : TimeseriesDate
    {
        private Frequency m_frequency;
        private int m_year, m_period;

        public PeriodicDate() { }

        public PeriodicDate(Frequency frequency, CalendarDate date)
        {
            m_frequency = frequency;
            // The frequency must be assigned first, since the conversion reads it through Code.
            fromCalendarDate(date);
        }

        public Frequency frequency { get { return m_frequency; } set { m_frequency = value; } }
        public int year { get { return m_year; } set { m_year = value; } }
        public int period { get { return m_period; } set { m_period = value; } }

        private Frequency.FrequencyCode Code { get { return m_frequency.frequencyCode; } }

        /// <summary>
        /// The period holding 1 January counts in the year before when its DateOf date falls there,
        /// and then year y starts at the next index.
        /// </summary>
        private long firstIndexOfYear(int y)
        {
            long i = Frequency.Index(new DateTime(y, 1, 1), Code);
            return Frequency.DateOf(i, Code).Year < y ? i + 1 : i;
        }

        /// <summary>
        /// Example: period 3 of year y is two indexes after the first index of y.
        /// </summary>
        internal long index() { return firstIndexOfYear(m_year) + m_period - 1; }

        private void fromIndex(long i)
        {
            m_year = Frequency.DateOf(i, Code).Year;
            // Year and period are both rebuilt from the index, so a move across a year end starts
            // numbering again from 1.
            m_period = (int)(i - firstIndexOfYear(m_year)) + 1;
        }

        public void fromCalendarDate(CalendarDate date) { fromIndex(Frequency.Index(date.toDateTime(), Code)); }

        public void advancePeriods(int n) { fromIndex(index() + n); }
        public void advanceOnePeriod() { advancePeriods(1); }
        public void retreatOnePeriod() { advancePeriods(-1); }
        /// <summary>
        /// Only the year changes; the period number is kept as it is.
        /// </summary>
        public void retreatOneYear() { m_year--; }

        public override bool isValid()
        {
            return m_frequency != null && m_frequency.isValid() && m_year >= 1 && m_year <= 9999 && m_period >= 1;
        }

        public override bool isEarlierThan(TimeseriesDate otherDate) { return CalendarDate.Compare(this, otherDate) < 0; }
        public override bool isLaterThan(TimeseriesDate otherDate) { return CalendarDate.Compare(this, otherDate) > 0; }
        public override bool isSameAs(TimeseriesDate otherDate) { return CalendarDate.Compare(this, otherDate) == 0; }

        public override int offsetOf(TimeseriesDate otherDate, Frequency frequency) { return CalendarDate.Offset(this, otherDate, frequency); }

        public override TimeseriesDate copy()
        {
            PeriodicDate date = new PeriodicDate();
            date.frequency = m_frequency == null ? null : m_frequency.copy();
            date.year = m_year;
            date.period = m_period;
            return date;
        }

        public override PeriodicDate toPeriodicDate(Frequency frequency)
        {
            // With the same frequency code a copy is returned, with no round trip through a
            // calendar date.
            if (frequency != null && m_frequency != null && frequency.code == m_frequency.code) return (PeriodicDate)copy();
            return new PeriodicDate(frequency, toCalendarDate());
        }

        public override CalendarDate toCalendarDate() { return new CalendarDate(Frequency.DateOf(index(), Code)); }

        public override string ToString() { return m_year + ":" + m_period; }
    }
}
