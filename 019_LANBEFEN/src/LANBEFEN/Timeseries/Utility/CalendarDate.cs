using System;

namespace LANBEFEN.Timeseries.Utility
{
    /// <summary>
    /// A date to the day (year, month, day).
    /// </summary>
    [Serializable]
    public class CalendarDate : TimeseriesDate
    {
        private int m_year, m_month, m_day;

        public CalendarDate() { }

        public CalendarDate(DateTime date) { fromDateTime(date); }

        public int year { get { return m_year; } set { m_year = value; } }
        public int month { get { return m_month; } set { m_month = value; } }
        public int day { get { return m_day; } set { m_day = value; } }

        public void fromDateTime(DateTime date)
        {
            m_year = date.Year;
            m_month = date.Month;
            m_day = date.Day;
        }

        public DateTime toDateTime() { return new DateTime(m_year, m_month, m_day); }

        /// <summary>
        /// Moves the date by a number of days (back when negative).
        /// </summary>
        public void advance(int days) { fromDateTime(toDateTime().AddDays(days)); }

        /// <summary>
        /// Day of the week, Sunday 0 to Saturday 6.
        /// </summary>
        public int dow() { return (int)toDateTime().DayOfWeek; }

        public string ToStringMMDDYYYY() { return m_month.ToString("00") + "/" + m_day.ToString("00") + "/" + m_year.ToString("0000"); }

        public override string ToString() { return m_year.ToString("0000") + "-" + m_month.ToString("00") + "-" + m_day.ToString("00"); }

        /// <summary>
        /// The time from the first date to the second.
        /// </summary>
        public static TimeSpan span(CalendarDate from, CalendarDate to) { return to.toDateTime() - from.toDateTime(); }

        public override bool isValid()
        {
            return m_year >= 1 && m_year <= 9999 && m_month >= 1 && m_month <= 12 && m_day >= 1 && m_day <= DateTime.DaysInMonth(m_year, m_month);
        }

        public override bool isEarlierThan(TimeseriesDate otherDate) { return Compare(this, otherDate) < 0; }
        public override bool isLaterThan(TimeseriesDate otherDate) { return Compare(this, otherDate) > 0; }
        public override bool isSameAs(TimeseriesDate otherDate) { return Compare(this, otherDate) == 0; }

        public override int offsetOf(TimeseriesDate otherDate, Frequency frequency) { return Offset(this, otherDate, frequency); }

        public override TimeseriesDate copy() { return toCalendarDate(); }

        public override PeriodicDate toPeriodicDate(Frequency frequency) { return new PeriodicDate(frequency, this); }

        public override CalendarDate toCalendarDate()
        {
            CalendarDate date = new CalendarDate();
            date.year = m_year;
            date.month = m_month;
            date.day = m_day;
            return date;
        }

        /// <summary>
        /// Orders two dates by their calendar dates; a missing date counts as unordered (2).
        /// </summary>
        internal static int Compare(TimeseriesDate a, TimeseriesDate b)
        {
            CalendarDate ca = a == null ? null : a.toCalendarDate();
            CalendarDate cb = b == null ? null : b.toCalendarDate();
            if (ca == null || cb == null) return 2;
            return ca.toDateTime().CompareTo(cb.toDateTime());
        }

        /// <summary>
        /// Periods from a to b at the frequency, negative when b comes first.
        /// </summary>
        internal static int Offset(TimeseriesDate a, TimeseriesDate b, Frequency frequency)
        {
            return (int)(b.toPeriodicDate(frequency).index() - a.toPeriodicDate(frequency).index());
        }
    }
}
