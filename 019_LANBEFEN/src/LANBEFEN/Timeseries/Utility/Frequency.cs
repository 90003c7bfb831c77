/*
 * Keeps a frequency as a bare integer code and looks up its names and ranks in static tables,
 * indexed by code, that the static constructor fills once. The period arithmetic maps a DateTime
 * to a period number (Index) and a period number back to its date (DateOf). Step,
 * GetDateDifference and IsDateValid are built on that pair, and any code outside 1 to 31 makes
 * Index and DateOf throw TimeseriesException.
 */
using System;
using System.Collections;
using System.Xml.Serialization;

namespace LANBEFEN.Timeseries.Utility
{
    /// <summary>
    /// The periodicity of a series: one of the 31 frequency codes, with the date arithmetic that
    /// steps, counts and checks dates at that frequency. A weekly or biweekly period ends on the
    /// weekday its code names; every other period is dated by its first day.
    /// </summary>
    [Serializable]
    public class Frequency
    {
        public enum FrequencyCode
        {
            UNSPECIFIED = 0,
            ANNUAL, SEMIANNUAL, QUARTERLY, BIMONTHLY_JANUARY, BIMONTHLY_FEBRUARY, MONTHLY, SEMIMONTHLY, TENDAY,
            WEEKLY_MONDAY, WEEKLY_TUESDAY, WEEKLY_WEDNESDAY, WEEKLY_THURSDAY, WEEKLY_FRIDAY, WEEKLY_SATURDAY, WEEKLY_SUNDAY,
            WEEKDAY, DAILY,
            BIWEEKLY1_MONDAY, BIWEEKLY1_TUESDAY, BIWEEKLY1_WEDNESDAY, BIWEEKLY1_THURSDAY, BIWEEKLY1_FRIDAY, BIWEEKLY1_SATURDAY, BIWEEKLY1_SUNDAY,
            BIWEEKLY2_MONDAY, BIWEEKLY2_TUESDAY, BIWEEKLY2_WEDNESDAY, BIWEEKLY2_THURSDAY, BIWEEKLY2_FRIDAY, BIWEEKLY2_SATURDAY, BIWEEKLY2_SUNDAY,
            UNKNOWN
        }

        /// <summary>
        /// Monday comes first, so entry d names the weekday that codes 9 + d, 18 + d and 25 + d end
        /// on.
        /// </summary>
        private static readonly string[] Days = { "MONDAY", "TUESDAY", "WEDNESDAY", "THURSDAY", "FRIDAY", "SATURDAY", "SUNDAY" };
        private static readonly string[] DayCodes = { "MO", "TU", "WE", "TH", "FR", "SA", "SU" };

        // Indexed by code: long name, abbreviation, server code, periods per year (0 = irregular)
        // and the approximate number of periods per year used to rank frequencies.
        private static readonly string[] LongNames = new string[32];
        private static readonly string[] Abbreviations = new string[32];
        private static readonly string[] ServerCodes = new string[32];
        /// <summary>
        /// Only codes 0 to 8 have an entry. periodsPerYear reads it only for codes 1 to 8 and Step
        /// only for 1 to 6, so the weekly, daily and biweekly codes never index past it.
        /// </summary>
        private static readonly int[] PerYear = { 0, 1, 2, 4, 6, 6, 12, 24, 36 };
        private static readonly int[] Rank = new int[32];

        /// <summary>
        /// The static constructor fills it for every code from 0 to 31, keyed by long name such as
        /// "WEEKLY (FRIDAY)".
        /// </summary>
        public static Hashtable dictCodesByLONGNAME = new Hashtable();

        static Frequency()
        {
            string[] names = { "UNSPECIFIED", "ANNUAL", "SEMIANNUAL", "QUARTERLY", "BIMONTHLY (JANUARY)", "BIMONTHLY (FEBRUARY)", "MONTHLY", "SEMIMONTHLY", "TENDAY" };
            string[] abbrs = { "", "A", "S", "Q", "BMJ", "BMF", "M", "SM", "T" };
            string[] server = { "", "ANNL", "SANN", "QUAR", "BMJA", "BMFE", "MONT", "SMON", "TEND" };
            for (int c = 0; c <= 8; c++)
            {
                LongNames[c] = names[c];
                Abbreviations[c] = abbrs[c];
                ServerCodes[c] = server[c];
                Rank[c] = PerYear[c];
            }
            // One pass fills the three seven-code blocks. d = 4 gives code 13 "WEEKLY
            // (FRIDAY)"/"WFR", code 22 "BIWEEKLY1 (FRIDAY)"/"B1FR" and code 29 "BIWEEKLY2
            // (FRIDAY)"/"B2FR", with abbreviation and server code the same string.
            for (int d = 0; d < 7; d++)
            {
                LongNames[9 + d] = "WEEKLY (" + Days[d] + ")";
                Abbreviations[9 + d] = ServerCodes[9 + d] = "W" + DayCodes[d];
                LongNames[18 + d] = "BIWEEKLY1 (" + Days[d] + ")";
                Abbreviations[18 + d] = ServerCodes[18 + d] = "B1" + DayCodes[d];
                LongNames[25 + d] = "BIWEEKLY2 (" + Days[d] + ")";
                Abbreviations[25 + d] = ServerCodes[25 + d] = "B2" + DayCodes[d];
                Rank[9 + d] = 52;
                Rank[18 + d] = Rank[25 + d] = 26;
            }
            // Codes 16 and 17 sit between the weekly and biweekly blocks, so they are set by hand.
            LongNames[16] = "WEEKDAY";
            Abbreviations[16] = "D5";
            ServerCodes[16] = "DWY";
            Rank[16] = 260;
            LongNames[17] = "DAILY";
            Abbreviations[17] = "D7";
            ServerCodes[17] = "DAY";
            Rank[17] = 365;
            for (int c = 0; c <= 31; c++)
            {
                dictCodesByLONGNAME[LongNames[c]] = (FrequencyCode)c;
            }
        }

        private int m_code;

        public Frequency() { m_code = (int)FrequencyCode.UNSPECIFIED; }

        public Frequency(FrequencyCode code) { m_code = (int)code; }

        public Frequency(int code) { m_code = code; }

        /// <summary>
        /// Takes an abbreviation ("Q"), a server code ("QUAR"), a long name or a number; anything
        /// else leaves the frequency unspecified.
        /// </summary>
        public Frequency(string text)
        {
            m_code = (int)FrequencyCode.UNSPECIFIED;
            if (text == null) return;
            // Matching ignores case and surrounding spaces: " monthly " finds code 6 by its long
            // name, and "m" finds it by its abbreviation.
            string t = text.Trim().ToUpperInvariant();
            int n;
            // A number is stored as the code without a range check; isValid then tells whether it
            // is one of the 31.
            if (int.TryParse(t, out n)) { m_code = n; return; }
            for (int c = 1; c <= 31; c++)
            {
                if (t == Abbreviations[c] || t == ServerCodes[c] || t == LongNames[c]) { m_code = c; return; }
            }
        }

        public int code
        {
            get { return m_code; }
            set { m_code = value; }
        }

        [XmlIgnore]
        public FrequencyCode frequencyCode
        {
            get { return (FrequencyCode)m_code; }
            set { m_code = (int)value; }
        }

        public string name() { return isValid() ? LongNames[m_code] : LongNames[0]; }

        public string abbreviation() { return isValid() ? Abbreviations[m_code] : ""; }

        public string magellan_code() { return isValid() ? ServerCodes[m_code] : ""; }

        public override string ToString() { return name(); }

        public Frequency copy() { return new Frequency(m_code); }

        public static Frequencies frequencies()
        {
            Frequencies all = new Frequencies();
            for (int c = 1; c <= 31; c++) all.Add(new Frequency(c));
            return all;
        }

        public bool isValid() { return m_code >= 1 && m_code <= 31; }
        public bool isAnnual() { return m_code == (int)FrequencyCode.ANNUAL; }
        public bool isSemiAnnual() { return m_code == (int)FrequencyCode.SEMIANNUAL; }
        public bool isQuarterly() { return m_code == (int)FrequencyCode.QUARTERLY; }
        public bool isBiMonthly() { return m_code == 4 || m_code == 5; }
        public bool isMonthly() { return m_code == (int)FrequencyCode.MONTHLY; }
        public bool isWeekly() { return m_code >= 9 && m_code <= 15; }
        public bool isWeekDay() { return m_code == (int)FrequencyCode.WEEKDAY; }
        public bool isDaily() { return m_code == (int)FrequencyCode.DAILY; }
        public bool isBiWeekly() { return m_code >= 18 && m_code <= 31; }
        /// <summary>
        /// Regular means one of the month-based codes 1 to 8; WEEKDAY and DAILY count as irregular,
        /// along with the weekly and biweekly codes.
        /// </summary>
        public bool isRegular() { return m_code >= 1 && m_code <= 8; }
        public bool isIrregular() { return m_code >= 9 && m_code <= 31; }

        /// <summary>
        /// These compare Rank, so DAILY (365) is higher than WEEKDAY (260), and biweekly (26) is
        /// higher than SEMIMONTHLY (24). An invalid code on either side gives false.
        /// </summary>
        public bool isHigherFrequency(Frequency other) { return other != null && isValid() && other.isValid() && Rank[m_code] > Rank[other.code]; }
        public bool isLowerFrequency(Frequency other) { return other != null && isValid() && other.isValid() && Rank[m_code] < Rank[other.code]; }
        public bool isSameFrequency(Frequency other) { return other != null && other.code == m_code; }

        /// <summary>
        /// Whole periods in a year; 0 for the weekly, biweekly and daily codes, whose count varies.
        /// </summary>
        public int periodsPerYear() { return isRegular() ? PerYear[m_code] : 0; }

        /// <summary>
        /// The weekday a weekly or biweekly period ends on (Sunday 0 ... Saturday 6), else -1.
        /// </summary>
        public int dow() { return dow((FrequencyCode)m_code); }

        private static int dow(FrequencyCode c)
        {
            int n = (int)c;
            // Code n of a block maps to (n - first + 1) % 7: WEEKLY_MONDAY (9) gives 1 and
            // WEEKLY_SUNDAY (15) gives 7 % 7 = 0, matching DayOfWeek.
            if (n >= 9 && n <= 15) return (n - 8) % 7;
            if (n >= 18 && n <= 24) return (n - 17) % 7;
            if (n >= 25 && n <= 31) return (n - 24) % 7;
            return -1;
        }

        #region Period arithmetic

        /// <summary>
        /// The number of the period that holds the date, counted from year 1.
        /// </summary>
        internal static long Index(DateTime date, FrequencyCode c)
        {
            // Counts months since year 0 with January as 0. March 2020 gives 2020 * 12 + 2 =
            // 24242, so QUARTERLY returns 24242 / 3 = 8080 and MONTHLY returns 24242.
            long months = date.Year * 12L + date.Month - 1;
            long days = date.Ticks / TimeSpan.TicksPerDay;   // day 0 is a Monday
            switch (c)
            {
                case FrequencyCode.ANNUAL: return date.Year;
                case FrequencyCode.SEMIANNUAL: return months / 6;
                case FrequencyCode.QUARTERLY: return months / 3;
                case FrequencyCode.BIMONTHLY_JANUARY: return months / 2;
                // The shift by one month makes periods start in February, April and so on to
                // December. January 2020 (24240) gives 12119, which DateOf dates 2019-12-01.
                case FrequencyCode.BIMONTHLY_FEBRUARY: return (months - 1) / 2;
                case FrequencyCode.MONTHLY: return months;
                case FrequencyCode.SEMIMONTHLY: return months * 2 + (date.Day > 15 ? 1 : 0);
                // Days 1-10, 11-20 and 21 to the month's end give 0, 1 and 2; the Min keeps day 31
                // in the third part.
                case FrequencyCode.TENDAY: return months * 3 + Math.Min((date.Day - 1) / 10, 2);
                // There are five numbers per week, Monday to Friday. A Saturday or Sunday (days %
                // 7 of 5 or 6) takes the number of the Friday before it.
                case FrequencyCode.WEEKDAY: return days / 7 * 5 + Math.Min(days % 7, 4);
                case FrequencyCode.DAILY: return days;
            }
            int anchor = dow(c);
            if (anchor < 0) throw new TimeseriesException("Frequency " + c + " has no periods.");
            // (days + 1) % 7 is the date's weekday, with Sunday as 0. Adding the days up to the
            // next anchor weekday (none if the date already is one) and dividing by 7 numbers the
            // week ending on it. For WEEKLY_FRIDAY on day 10, a Thursday: 10 + (5 - 4 + 7) % 7 =
            // 11, and 11 / 7 = 1.
            long week = (days + (anchor - (days + 1) % 7 + 7) % 7) / 7;
            if (c <= FrequencyCode.WEEKLY_SUNDAY) return week;
            long parity = c >= FrequencyCode.BIWEEKLY2_MONDAY ? 1 : 0;
            // Biweekly periods end only in even weeks (BIWEEKLY1) or odd weeks (BIWEEKLY2), so a
            // week of the other parity rolls forward to the next week before halving.
            if (week % 2 != parity) week++;
            return (week - parity) / 2;
        }

        /// <summary>
        /// The date of a period: its first day, or its last day for weekly and biweekly codes.
        /// </summary>
        internal static DateTime DateOf(long index, FrequencyCode c)
        {
            switch (c)
            {
                case FrequencyCode.ANNUAL: return FromMonths(index * 12, 1);
                case FrequencyCode.SEMIANNUAL: return FromMonths(index * 6, 1);
                case FrequencyCode.QUARTERLY: return FromMonths(index * 3, 1);
                case FrequencyCode.BIMONTHLY_JANUARY: return FromMonths(index * 2, 1);
                case FrequencyCode.BIMONTHLY_FEBRUARY: return FromMonths(index * 2 + 1, 1);
                case FrequencyCode.MONTHLY: return FromMonths(index, 1);
                case FrequencyCode.SEMIMONTHLY: return FromMonths(index / 2, index % 2 == 0 ? 1 : 16);
                case FrequencyCode.TENDAY: return FromMonths(index / 3, (int)(index % 3) * 10 + 1);
                // This undoes Index: period 6 is 1 * 7 + 1 = day 8, the Tuesday of the second
                // week.
                case FrequencyCode.WEEKDAY: return new DateTime((index / 5 * 7 + index % 5) * TimeSpan.TicksPerDay);
                case FrequencyCode.DAILY: return new DateTime(index * TimeSpan.TicksPerDay);
            }
            int anchor = dow(c);
            if (anchor < 0) throw new TimeseriesException("Frequency " + c + " has no periods.");
            long week = c <= FrequencyCode.WEEKLY_SUNDAY ? index : index * 2 + (c >= FrequencyCode.BIWEEKLY2_MONDAY ? 1 : 0);
            // (anchor + 6) % 7 turns the Sunday-0 weekday into a Monday-0 offset within the week,
            // so week 1 of WEEKLY_FRIDAY is day 7 + 4 = 11, matching Index.
            return new DateTime((week * 7 + (anchor + 6) % 7) * TimeSpan.TicksPerDay);
        }

        private static DateTime FromMonths(long months, int day)
        {
            return new DateTime((int)(months / 12), (int)(months % 12) + 1, day);
        }

        /// <summary>
        /// Moves a date by n periods. Yearly to monthly codes keep the day of the month, weekly,
        /// biweekly and daily codes the weekday; the others land on their period's date.
        /// </summary>
        internal static DateTime Step(DateTime date, FrequencyCode c, int n)
        {
            int code = (int)c;
            // For QUARTERLY with n = -1, this moves -12 / 4 = -3 months. AddMonths clamps the day,
            // so 31 January plus one month is the end of February.
            if (code >= 1 && code <= 6) return date.AddMonths(n * 12 / PerYear[code]);
            if (c == FrequencyCode.DAILY) return date.AddDays(n);
            if (c >= FrequencyCode.WEEKLY_MONDAY && c <= FrequencyCode.WEEKLY_SUNDAY) return date.AddDays(7 * n);
            if (c >= FrequencyCode.BIWEEKLY1_MONDAY && c <= FrequencyCode.BIWEEKLY2_SUNDAY) return date.AddDays(14 * n);
            // SEMIMONTHLY, TENDAY and WEEKDAY step through the period number. TENDAY from 25
            // January lands on 1 February, and WEEKDAY from a Saturday lands on the next Monday;
            // UNSPECIFIED throws here.
            return DateOf(Index(date, c) + n, c);
        }

        public static DateTime GetNextDate(DateTime date, FrequencyCode c) { return Step(date, c, 1); }

        public static DateTime GetPrevDate(DateTime date, FrequencyCode c) { return Step(date, c, -1); }

        /// <summary>
        /// The number of periods from start to end (negative when end comes first).
        /// </summary>
        public static int GetDateDifference(DateTime end, DateTime start, FrequencyCode c)
        {
            // This counts period numbers, not elapsed time: MONTHLY from 31 January to 1 February
            // gives 1.
            return (int)(Index(end, c) - Index(start, c));
        }

        /// <summary>
        /// True when the date is the date of its own period (see DateOf).
        /// </summary>
        public static bool IsDateValid(DateTime date, FrequencyCode c)
        {
            // The comparison is with date.Date, so the time of day is ignored. QUARTERLY holds on
            // 1 April but not on 2 April, and WEEKLY_FRIDAY holds only on Fridays.
            return c > FrequencyCode.UNSPECIFIED && c < FrequencyCode.UNKNOWN && DateOf(Index(date, c), c) == date.Date;
        }

        #endregion
    }
}
