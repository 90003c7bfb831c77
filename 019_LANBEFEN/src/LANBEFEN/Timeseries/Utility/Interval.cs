using System;

namespace LANBEFEN.Timeseries.Utility
{
    /// <summary>
    /// A frequency with a start and an end date, both ends included. Without dates it stands for
    /// "all available data".
    /// </summary>
    [Serializable]
    public class Interval
    {
        private Frequency m_frequency;
        private TimeseriesDate m_start, m_end;

        public Interval() { }

        public Interval(Frequency frequency, TimeseriesDate start, TimeseriesDate end)
        {
            m_frequency = frequency;
            m_start = start;
            m_end = end;
        }

        public Frequency frequency { get { return m_frequency; } set { m_frequency = value; } }
        public TimeseriesDate start { get { return m_start; } set { m_start = value; } }
        public TimeseriesDate end { get { return m_end; } set { m_end = value; } }

        public Interval copy()
        {
            return new Interval(m_frequency == null ? null : m_frequency.copy(),
                m_start == null ? null : m_start.copy(), m_end == null ? null : m_end.copy());
        }

        public bool isValid()
        {
            return m_frequency != null && m_frequency.isValid() && m_start != null && m_start.isValid() && m_end != null && m_end.isValid();
        }

        /// <summary>
        /// The number of periods from start to end, both included; 0 when invalid or reversed.
        /// </summary>
        public int size()
        {
            if (!isValid()) return 0;
            int n = m_start.offsetOf(m_end, m_frequency) + 1;
            return n > 0 ? n : 0;
        }

        /// <summary>
        /// The start's period number within its year.
        /// </summary>
        public int getStartPeriod() { return m_start.toPeriodicDate(m_frequency).period; }

        /// <summary>
        /// Periods from this interval's start to the other's, at this interval's frequency.
        /// </summary>
        public int startDateOffset(Interval other) { return m_start.offsetOf(other.start, m_frequency); }

        public bool isEqual(Interval other)
        {
            return other != null && m_frequency != null && m_frequency.isSameFrequency(other.frequency)
                && SameDate(m_start, other.start) && SameDate(m_end, other.end);
        }

        private static bool SameDate(TimeseriesDate a, TimeseriesDate b) { return a == null ? b == null : a.isSameAs(b); }

        public bool isHigherFrequency(Interval other) { return m_frequency != null && m_frequency.isHigherFrequency(other.frequency); }

        public bool isLowerFrequency(Interval other) { return m_frequency != null && m_frequency.isLowerFrequency(other.frequency); }

        /// <summary>
        /// Re-expresses the interval at another frequency: the start becomes the new period that
        /// holds the first day of the old start period, the end the one that holds the last day
        /// of the old end period.
        /// </summary>
        public void newFrequency(Frequency f)
        {
            if (isValid() && f != null && f.isValid())
            {
                Frequency.FrequencyCode from = m_frequency.frequencyCode, to = f.frequencyCode;
                long s = Frequency.Index(m_start.toCalendarDate().toDateTime(), from);
                long e = Frequency.Index(m_end.toCalendarDate().toDateTime(), from);
                DateTime first = FirstDay(s, from), last = FirstDay(e + 1, from).AddDays(-1);
                m_start = new CalendarDate(Frequency.DateOf(Frequency.Index(first, to), to));
                m_end = new CalendarDate(Frequency.DateOf(Frequency.Index(last, to), to));
            }
            m_frequency = f == null ? null : f.copy();
        }

        private static DateTime FirstDay(long index, Frequency.FrequencyCode c)
        {
            Frequency f = new Frequency(c);
            return f.isWeekly() || f.isBiWeekly() ? Frequency.DateOf(index - 1, c).AddDays(1) : Frequency.DateOf(index, c);
        }

        /// <summary>
        /// Moves the start and end to the dates of the periods that hold them.
        /// </summary>
        public void adjustDates()
        {
            if (m_frequency == null || !m_frequency.isValid()) return;
            if (m_start != null && m_start.toCalendarDate() != null) m_start = m_start.toPeriodicDate(m_frequency).toCalendarDate();
            if (m_end != null && m_end.toCalendarDate() != null) m_end = m_end.toPeriodicDate(m_frequency).toCalendarDate();
        }

        /// <summary>
        /// The same move for weekly and biweekly series: each date goes to the weekday its week
        /// ends on.
        /// </summary>
        public void adjustWeeklyDates() { adjustDates(); }

        public override string ToString() { return (m_frequency == null ? "" : m_frequency.name()) + " " + m_start + " - " + m_end; }
    }
}
