using System;

namespace LANBEFEN.Timeseries.Utility
{
    /// <summary>
    /// A start given as a number of periods counted back from the end; it has no date of its own
    /// until the collection resolves it against an end date.
    /// </summary>
    [Serializable]
    public class NumberOfPeriodsDate : TimeseriesDate
    {
        private int m_numberOfPeriods;

        public NumberOfPeriodsDate() { }

        public NumberOfPeriodsDate(int numberOfPeriods) { m_numberOfPeriods = numberOfPeriods; }

        public int numberOfPeriods { get { return m_numberOfPeriods; } set { m_numberOfPeriods = value; } }

        public override bool isValid() { return m_numberOfPeriods > 0; }

        public override bool isEarlierThan(TimeseriesDate otherDate) { return false; }
        public override bool isLaterThan(TimeseriesDate otherDate) { return false; }
        public override bool isSameAs(TimeseriesDate otherDate)
        {
            return otherDate is NumberOfPeriodsDate && ((NumberOfPeriodsDate)otherDate).numberOfPeriods == m_numberOfPeriods;
        }

        public override int offsetOf(TimeseriesDate otherDate, Frequency frequency) { throw Unresolved(); }

        public override TimeseriesDate copy() { return new NumberOfPeriodsDate(m_numberOfPeriods); }

        public override PeriodicDate toPeriodicDate(Frequency frequency) { throw Unresolved(); }

        public override CalendarDate toCalendarDate() { return null; }

        private TimeseriesException Unresolved() { return new TimeseriesException("A number of periods has no date of its own."); }

        public override string ToString() { return m_numberOfPeriods + " periods"; }
    }
}
