/*
 * Calendar date captured from the local clock when the object is built. An integer offset is
 * applied in periods of a given frequency when it is converted to a CalendarDate.
 */
using System;

namespace LANBEFEN.Timeseries.Utility
{

    [Serializable()] public class CalendarCurrentDate : CalendarDate
    {

        /// <summary>
        /// The date is fixed here at construction and does not move forward with the clock
        /// afterwards.
        /// </summary>
        public CalendarCurrentDate() : base() 
		{
			fromDateTime(DateTime.Now);
		}
        public CalendarCurrentDate(int offset)
            : base()
        {
            fromDateTime(DateTime.Now);
            this.offset = offset;
        }

        /// <summary>
        /// Constructs a throwaway instance, reading the clock, just to return its runtime type.
        /// </summary>
        public static Type getObjectType() { return (new CalendarCurrentDate()).GetType(); }

        /// <summary>
        /// The new instance first reads the clock, then has its year, month and day overwritten.
        /// The copy therefore keeps the date captured by this object, not the time of copying.
        /// </summary>
        public override TimeseriesDate copy() {
            CalendarCurrentDate new_date = new CalendarCurrentDate();
			new_date.year = this.year;
			new_date.month = this.month;
			new_date.day = this.day;
            new_date.offset = this.offset;
			return new_date;
		}

        private int m_offset;
        public int offset { get { return m_offset; } set { m_offset = value; } }

        /// <summary>
        /// When offset is 0, or frequency is null or not valid, this returns the plain captured
        /// date. Otherwise it wraps the date in a PeriodicDate of that frequency and moves it by
        /// offset periods before converting back. With offset 0 the frequency is never checked.
        /// </summary>
        public CalendarDate toCalendarDate(Frequency frequency)
        {
            CalendarDate current_date = toCalendarDate();
            if (offset != 0 && frequency != null && frequency.isValid())
            {
                PeriodicDate pdate = new PeriodicDate(frequency, current_date);
                pdate.advancePeriods(offset);
                current_date = pdate.toCalendarDate();
            }
            return current_date;
        }
    }//CalendarCurrentDate
}//LANBEFEN.Timeseries.Utility
