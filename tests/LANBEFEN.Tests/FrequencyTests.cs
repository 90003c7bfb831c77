/*
 * Checks the Frequency helpers, the period arithmetic of PeriodicDate and the lookups tied to
 * frequencies. xUnit builds a new instance per test, so the constructor sets the invariant culture
 * on the current thread before each test. The D helper parses the ISO dates used in the inline
 * data. The tests cover one-period steps and period counts per code, round trips from names and
 * abbreviations back to codes, and base-period labels for attribute ranges. They also cover which
 * year a period belongs to, and the frequency a series takes from its identifier when it has no
 * vector.
 */
using System;
using System.Globalization;
using System.Threading;
using LANBEFEN.Timeseries;
using LANBEFEN.Timeseries.Utility;
using Xunit;
using Code = LANBEFEN.Timeseries.Utility.Frequency.FrequencyCode;

namespace LANBEFEN.Tests
{
    public class FrequencyTests
    {
        public FrequencyTests()
        {
            // The labels compared below contain month names and decimal numbers, which would be
            // written differently under other cultures.
            Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
        }

        private static DateTime D(string s) { return DateTime.ParseExact(s, "yyyy-MM-dd", CultureInfo.InvariantCulture); }

        /// <summary>
        /// For daily data, 28 Feb 2020 steps to 29 Feb because 2020 is a leap year, and 28 Feb 2021
        /// lies 366 days later. For weekdays, Friday 3 Jan steps to Monday 6 Jan, and Friday 10 Jan
        /// is five periods on.
        /// </summary>
        [Theory]
        [InlineData(Code.ANNUAL, "2020-01-01", "2021-01-01", "2019-01-01", "2030-01-01", 10)]
        [InlineData(Code.QUARTERLY, "2020-01-01", "2020-04-01", "2019-10-01", "2021-01-01", 4)]
        [InlineData(Code.MONTHLY, "2020-12-01", "2021-01-01", "2020-11-01", "2021-12-01", 12)]
        [InlineData(Code.WEEKLY_FRIDAY, "2020-01-03", "2020-01-10", "2019-12-27", "2020-12-25", 51)]
        [InlineData(Code.WEEKDAY, "2020-01-03", "2020-01-06", "2020-01-02", "2020-01-10", 5)]
        [InlineData(Code.DAILY, "2020-02-28", "2020-02-29", "2020-02-27", "2021-02-28", 366)]
        public void StepsOnePeriodAndCountsPeriods(Code code, string date, string next, string prev, string later, int periods)
        {
            Assert.Equal(D(next), Frequency.GetNextDate(D(date), code));
            Assert.Equal(D(prev), Frequency.GetPrevDate(D(date), code));
            // GetDateDifference counts periods from its second argument to its first, so swapping
            // the arguments negates the count.
            Assert.Equal(periods, Frequency.GetDateDifference(D(later), D(date), code));
            Assert.Equal(-periods, Frequency.GetDateDifference(D(date), D(later), code));
        }

        [Fact]
        public void EveryFrequencyNameAndAbbreviationLeadsBackToItsCode()
        {
            // The graph preview looks the shown name up; a GALTAVEX identifier carries the abbreviation.
            foreach (Frequency f in Frequency.frequencies())
            {
                // The long-name dictionary yields an untyped value that must be cast back to
                // FrequencyCode before comparing.
                Assert.Equal(f.frequencyCode, (Code)Frequency.dictCodesByLONGNAME[f.name()]);
                Assert.Equal(f.code, new Frequency(f.abbreviation()).code);
                Assert.Equal(f.code, new Frequency(f.magellan_code()).code);
            }
            Assert.Equal(31, Frequency.frequencies().Count);
            // An unknown name gives a Frequency that reports itself invalid rather than throwing.
            Assert.False(new Frequency("no such frequency").isValid());
        }

        /// <summary>
        /// Two whole years are named as years, one month as a month, and two whole quarters as
        /// quarters. A three-day range fits no coarser frequency, so it is named by its daily
        /// dates.
        /// </summary>
        [Theory]
        [InlineData("2000-01-01", "2001-12-31", "2000-2001 = 100.00")]
        [InlineData("2004-03-01", "2004-03-31", "Mar 2004 = 100.00")]
        [InlineData("2005-04-01", "2005-09-30", "2005Q2-2005Q3 = 100.00")]
        [InlineData("2005-04-03", "2005-04-05", "Apr 03, 2005-Apr 05, 2005 = 100.00")]
        public void BasePeriodRangeIsNamedAtTheCoarsestFittingFrequency(string begin, string end, string label)
        {
            TimeseriesAttributes a = new TimeseriesAttributes();
            a.basePeriodSet = true;
            a.basePeriodOption = (long)BasePeriodOptions.RANGE;
            a.basePeriodBegin = D(begin);
            a.basePeriodEnd = D(end);
            a.basePeriodValue = 100;
            Assert.Equal(label, a.basePeriod());
        }

        [Fact]
        public void PeriodsBelongToTheYearOfTheirDate()
        {
            // 15 Feb 2020 lies in the first quarter; stepping back one period crosses into Q4
            // 2019, which starts on 1 October.
            PeriodicDate q = new PeriodicDate(new Frequency(Code.QUARTERLY), new CalendarDate(D("2020-02-15")));
            Assert.Equal(new[] { 2020, 1 }, new[] { q.year, q.period });
            q.retreatOnePeriod();
            Assert.Equal(new[] { 2019, 4 }, new[] { q.year, q.period });
            Assert.Equal(D("2019-10-01"), q.toCalendarDate().toDateTime());

            // A week ending on Friday 1 Jan 2021 is that year's first, even for its Thursday.
            PeriodicDate w = new PeriodicDate(new Frequency(Code.WEEKLY_FRIDAY), new CalendarDate(D("2020-12-31")));
            Assert.Equal(new[] { 2021, 1 }, new[] { w.year, w.period });
            // advancePeriods with -1 steps back like retreatOnePeriod, here to week 52 of 2020,
            // which ends Friday 25 December.
            w.advancePeriods(-1);
            Assert.Equal(new[] { 2020, 52 }, new[] { w.year, w.period });
            Assert.Equal(D("2020-12-25"), w.toCalendarDate().toDateTime());

            // February bimonthly periods start in even months, so January closes the year before.
            PeriodicDate b = new PeriodicDate(new Frequency(Code.BIMONTHLY_FEBRUARY), new CalendarDate(D("2020-01-20")));
            Assert.Equal(new[] { 2019, 6 }, new[] { b.year, b.period });
        }

        [Fact]
        public void ALoadedSeriesWithoutAVectorTakesTheFrequencyOfItsIdentifier()
        {
            Timeseries.Timeseries ts = new Timeseries.Timeseries();
            // With the vector removed, FrequencyCode falls back to the frequency held in the
            // GALTAVEX identifier.
            ts.data.vector = null;
            ts.metadata.identifier.galtavex = new GALTAVEXIdentifier("USECON", "GDP", new Frequency(Code.QUARTERLY));
            Assert.Equal(Code.QUARTERLY, ts.FrequencyCode);
        }
    }
}
