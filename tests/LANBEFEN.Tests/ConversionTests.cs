/*
 * Checks that a series converts to a coarser frequency and that Interval counts and widens its
 * periods. A monthly series from February to December 2020 is converted to quarters through
 * transform, with only the target frequency in the options. The test then compares the result's
 * values and interval, and confirms that the source series keeps its own interval. A second test
 * checks how Interval.size counts periods and how newFrequency moves an interval's end to a finer
 * frequency.
 */
using System;
using LANBEFEN.Timeseries;
using LANBEFEN.Timeseries.Utility;
using Xunit;
using Code = LANBEFEN.Timeseries.Utility.Frequency.FrequencyCode;

namespace LANBEFEN.Tests
{
    public class ConversionTests
    {
        // February to December 2020, each value its month's number.
        private static Timeseries.Timeseries Monthly()
        {
            Timeseries.Timeseries ts = new Timeseries.Timeseries();
            // Eleven values, one per month of the interval set below, matching the source size of
            // 11 asserted after the conversion.
            ts.data.vector.values = new double[] { 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12 };
            ts.data.vector.interval = new Interval(new Frequency(Code.MONTHLY),
                new CalendarDate(new DateTime(2020, 2, 1)), new CalendarDate(new DateTime(2020, 12, 1)));
            return ts;
        }

        /// <summary>
        /// Q1 holds only February and March, so the average is (2+3)/2 = 2.5 and the last value is
        /// 3. The total is NaN because January is missing. Q2 averages 4, 5 and 6 to 5 and totals
        /// 15.
        /// </summary>
        [Theory]
        [InlineData("ConvertAverage", new[] { 2.5, 5, 8, 11 })]
        [InlineData("ConvertLast", new[] { 3.0, 6, 9, 12 })]
        [InlineData("ConvertTotal", new[] { double.NaN, 15, 24, 33 })]
        public void MonthlyToQuarterly(string function, double[] expected)
        {
            TimeseriesOptions tso = new TimeseriesOptions();
            // Only the frequency is given; the asserts below expect the bounds to come from the
            // source, widened to whole quarters (January to October).
            tso.interval = new Interval(new Frequency(Code.QUARTERLY), null, null);
            Timeseries.Timeseries monthly = Monthly();

            Timeseries.Timeseries quarterly = monthly.transform(function, tso);

            Assert.True(quarterly.metadata.fnOK, quarterly.metadata.fnFailure);
            Assert.Equal(expected, quarterly.data.vector.values);
            Interval i = quarterly.data.vector.interval;
            Assert.Equal(4, i.size());
            Assert.Equal(new DateTime(2020, 1, 1), i.start.toCalendarDate().toDateTime());
            Assert.Equal(new DateTime(2020, 10, 1), i.end.toCalendarDate().toDateTime());
            // The source still spans 11 monthly periods, so transform leaves the series it was
            // called on unchanged.
            Assert.Equal(11, monthly.data.vector.interval.size());
        }

        [Fact]
        public void IntervalSizeCountsBothEndsAndNothingWhenReversed()
        {
            Frequency weekly = new Frequency(Code.WEEKLY_FRIDAY);
            // Fridays 3, 10 and 17 January 2020 lie in the range, so the count is 3 even though
            // the range starts on Wednesday 1 January.
            Assert.Equal(3, new Interval(weekly, new CalendarDate(new DateTime(2020, 1, 1)), new CalendarDate(new DateTime(2020, 1, 17))).size());
            // A reversed range counts zero rather than a negative number, and so does a
            // default-constructed interval.
            Assert.Equal(0, new Interval(weekly, new CalendarDate(new DateTime(2020, 1, 17)), new CalendarDate(new DateTime(2020, 1, 1))).size());
            Assert.Equal(0, new Interval().size());

            // Quarters to months cover whole quarters: Q1 to Q4 is January to December.
            Interval q = new Interval(new Frequency(Code.QUARTERLY), new CalendarDate(new DateTime(2020, 1, 1)), new CalendarDate(new DateTime(2020, 10, 1)));
            // newFrequency changes the interval in place; the end moves from 1 October to 1
            // December, the last month of Q4.
            q.newFrequency(new Frequency(Code.MONTHLY));
            Assert.Equal(12, q.size());
            Assert.Equal(new DateTime(2020, 12, 1), q.end.toCalendarDate().toDateTime());
        }
    }
}
