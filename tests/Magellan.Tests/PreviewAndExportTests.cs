/*
 * Tests of the graph preview, of export to the host and of reading and setting the mnemonic
 * preference through the host, each resolved from a fresh container built by Browser.Container.
 * Tests that need series reuse the United States search from SearchTests.UnitedStates. Reported
 * problems are captured by subscribing plain lists to the event aggregator's events. The recording
 * Host fake is passed into the container; tests set LoadResult and Context before a call and read
 * Loaded, Set and Shown after it.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.Linq;
using System.Threading;
using Browser.Infrastructure;
using GARRALIN.DataInsight.Database.Allatia.Contracts;
using Magellan.EViews;
using Magellan.Graph;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Unity;
using Models.Timeseries;
using Xunit;

namespace Magellan.Tests
{
    public class PreviewAndExportTests
    {
        /// <summary>The extension's end of the pipe, as the host holds it: it records what it is sent.</summary>
        private class Host : IServiceGARRALINDatabaseAllatia
        {
            /// <summary>
            /// Replaced by every LoadSeries call and null until the first export, so it always
            /// holds the most recent batch.
            /// </summary>
            public IList<EViewsTimeSeriesDTO> Loaded;
            /// <summary>
            /// Returned by every LoadSeries call; the default carries no Exception, which the
            /// exporter takes as success, and the export test swaps in one with an Exception to
            /// force a reported problem.
            /// </summary>
            public ImportToEViewsResult LoadResult = new ImportToEViewsResult();
            /// <summary>
            /// Returned as it is, so while it is null the accessor gets no answer at all.
            /// </summary>
            public AllatiaGetContextResult Context;
            /// <summary>
            /// Nullable so that null means the host was never asked to set a preference.
            /// </summary>
            public MnemonicPreference? Set;
            /// <summary>
            /// Counts ShowDatabase calls; the export test uses it to check that a failed load does
            /// not show the database again.
            /// </summary>
            public int Shown;

            public long Test() { return 0; }
            public ImportToEViewsResult LoadSeries(IList<EViewsTimeSeriesDTO> series) { Loaded = series; return LoadResult; }
            public void ShowDatabase() { Shown++; }
            /// <summary>
            /// Every call answers with an error message, so each set through the accessor publishes
            /// "Not saved" as a problem.
            /// </summary>
            public AllatiaSetContextResult SetMnemonicPreference(MnemonicPreference preference) { Set = preference; return new AllatiaSetContextResult { ErrorMessage = "Not saved" }; }
            public AllatiaGetContextResult GetMnemonicPreference() { return Context; }
        }

        public PreviewAndExportTests()
        {
            // Dates and doubles are turned into text in assertions, such as "3.7" and "yyyy-MM",
            // so the culture is fixed rather than taken from the machine.
            Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
        }

        [Fact]
        public void GraphPreviewLoadsTheValuesAndMovesItsWindowByObservations()
        {
            var container = Browser.Container();
            var rate = SearchTests.UnitedStates(container).Series.Single(s => s.SeriesId == 1004);
            var helper = container.Resolve<IGraphPreviewHelper>();
            var shown = new List<ITimeseriesModel>();

            helper.UpdateGraphPreview(rate, (series, settings, h) => shown.Add(series));
            // Values arrive in the background; the loop polls every 20 ms for up to 20 seconds,
            // and if they never arrive the assertions below fail.
            var clock = Stopwatch.StartNew();
            while (!rate.HasValuesDownloaded && clock.Elapsed < TimeSpan.FromSeconds(20)) Thread.Sleep(20);

            // The first two callbacks pass a null series before any loaded one.
            Assert.Equal(new ITimeseriesModel[] { null, null }, shown.Take(2));
            // 24 monthly values, January 2022 through December 2023, the last being 3.7.
            Assert.Equal(24, rate.Values.Length);
            Assert.Equal(3.7, rate.Values[23]);
            var points = new List<string>();
            bool allMissing;
            // Each value is handed back with its period date; allMissing reports whether none of
            // them can be plotted.
            helper.ConvertToDataPoints(rate, (date, value) => points.Add(date.ToString("yyyy-MM") + " " + value), out allMissing);
            Assert.False(allMissing);
            Assert.Equal("2023-12 3.7", points.Last());

            // A fresh adjuster covers the whole series: 24 observations from January 2022.
            var window = helper.GetAdjuster(rate);
            Assert.Equal(24, window.Observations);
            Assert.Equal(new DateTime(2022, 1, 1), window.StartDate);
            // The end stays at December 2023 and the start moves: 6 months ending December start
            // in July 2023, and one fewer starts in August.
            Assert.True(window.TrySetObservations(6));
            Assert.Equal(new DateTime(2023, 7, 1), window.StartDate);
            Assert.True(window.TryDecrementObservations());
            Assert.Equal(new DateTime(2023, 8, 1), window.StartDate);
            // A count of 1 is refused and the previous count of 5 is kept.
            Assert.False(window.TrySetObservations(1));
            Assert.Equal(5, window.Observations);
            // Moving the end keeps the count; an end outside the series is flagged and changes nothing else.
            Assert.True(window.SetEndDate(new DateTime(2023, 6, 1)));
            // Five observations ending June 2023 run February through June.
            Assert.Equal(new DateTime(2023, 2, 1), window.StartDate);
            Assert.True(window.SetEndDate(new DateTime(2025, 1, 1)));
            Assert.False(window.AreDatesValid);
            Assert.Equal(new DateTime(2023, 2, 1), window.StartDate);
            // An end between period dates walks back to the first period and counts only those shown.
            var whole = helper.GetAdjuster(rate);
            // The 15th falls between period dates, so the last period shown is June 2023; January
            // 2022 through June 2023 is 18 observations, and the start keeps the end date's day.
            Assert.True(whole.SetEndDate(new DateTime(2023, 6, 15)));
            Assert.Equal(new DateTime(2022, 1, 15), whole.StartDate);
            Assert.Equal(18, whole.Observations);
        }

        [Fact]
        public void ValuesOutsideTheChartsRangeAreMissing()
        {
            // Of two annual values, 2e27 lies outside the chart's range and is treated like the
            // NaN beside it, so both come back as NaN and allMissing is true.
            var helper = Browser.Container().Resolve<IGraphPreviewHelper>();
            var series = new TimeseriesModel
            {
                Frequency = "ANNUAL", StartDate = new Models.Timeseries.Attributes.DateTimeAttribute(new DateTime(2020, 1, 1)),
                Values = new[] { 2e27, double.NaN }
            };
            var values = new List<double>();
            bool allMissing;

            helper.ConvertToDataPoints(series, (date, value) => values.Add(value), out allMissing);

            Assert.True(allMissing);
            Assert.True(values.All(double.IsNaN));
        }

        [Fact]
        public void ExportSendsTheSelectedSeriesToTheHostAndReportsItsError()
        {
            var host = new Host();
            var container = Browser.Container(host: host);
            var results = SearchTests.UnitedStates(container);
            // Only the checked rows are exported, in list order: the quarterly GDP series and its
            // forecast.
            results.Series.Single(s => s.SeriesId == 1001).IsSelected = true;
            results.Series.Single(s => s.SeriesId == 1009).IsSelected = true;
            var problems = new List<string>();
            container.Resolve<IEventAggregator>().GetEvent<ImportToEViewsProblemMessageEvent>().Subscribe(problems.Add);
            var exporter = container.Resolve<ITimeSeriesToEViewsExporter>();

            // One export loads both series in a single LoadSeries call and then shows the database
            // once.
            exporter.Export(results.CheckedSeries);

            Assert.Equal(1, host.Shown);
            Assert.Empty(problems);
            var gdp = host.Loaded[0];
            Assert.Equal("GDP", gdp.EViewsId);
            Assert.Equal(1001UL, gdp.SeriesId);
            Assert.Equal("HIST", gdp.SeriesType);
            Assert.Equal("QUAR", gdp.FrequencyCode);
            Assert.Equal(new[] { "USECON" }, gdp.SeriesBanks);
            Assert.Equal(new[] { "Federal Statistical Office" }, gdp.Sources);
            // The attributes map carries the start date as a DateTime, along with the type and
            // units.
            Assert.Equal(new DateTime(2021, 1, 1), gdp.Attributes["Start"]);
            Assert.Equal("series", gdp.Attributes["PkType"]);
            Assert.Equal("US dollars", gdp.Attributes["Units"]);
            // The forecast's id is its name with the type code appended, not the bare mnemonic.
            Assert.Equal("GDPF.F", host.Loaded[1].EViewsId);

            // A load result carrying an exception publishes only its message, and the database is
            // not shown again.
            host.LoadResult = new ImportToEViewsResult { Exception = new Exception("Database is read-only") };
            exporter.Export(results.CheckedSeries);
            Assert.Equal(new[] { "Database is read-only" }, problems);
            Assert.Equal(1, host.Shown);
        }

        [Fact]
        public void AHostThatIsNotThereIsReportedOtherFailuresAreNot()
        {
            var container = Browser.Container();
            var problems = new List<string>();
            container.Resolve<IEventAggregator>().GetEvent<EViewsConnectionProblemMessageEvent>().Subscribe(problems.Add);
            var resolver = container.Resolve<IAllatiaInteractionCallServiceResolver>();

            // A missing endpoint is swallowed and published as a connection problem; any other
            // exception is rethrown and not published, so exactly one message is recorded.
            resolver.OnAbort(new System.ServiceModel.EndpointNotFoundException());
            Assert.Throws<InvalidOperationException>(() => resolver.OnAbort(new InvalidOperationException()));

            Assert.StartsWith("Could not connect to Contoso Economics Database in EViews.", problems.Single());
        }

        [Fact]
        public void MnemonicPreferenceIsReadAndSetThroughTheHost()
        {
            var host = new Host();
            var container = Browser.Container(host: host);
            var problems = new List<string>();
            container.Resolve<IEventAggregator>().GetEvent<AllatiaContextAccessProblemMessageEvent>().Subscribe(problems.Add);
            // The accessor falls back to GALTAVEX whenever the host gives no usable answer.
            var accessor = container.Resolve<IAllatiaContextAccessor>();

            // No answer: the Galtavex names.
            Assert.Equal(MnemonicPreference.GALTAVEX, accessor.GetMnemonicPreference());
            host.Context = new AllatiaGetContextResult { MnemonicPreference = MnemonicPreference.BELROBEX };
            Assert.Equal(MnemonicPreference.BELROBEX, accessor.GetMnemonicPreference());
            // A result carrying an exception publishes its message, while the null context above
            // published nothing, which gives the two messages in this order.
            host.Context = new AllatiaGetContextResult { Exception = new Exception("No connection") };
            Assert.Equal(MnemonicPreference.GALTAVEX, accessor.GetMnemonicPreference());

            // The value still reaches the host, and the host's error message is published after
            // the earlier one.
            accessor.SetMnemonicPreference(MnemonicPreference.BELROBEX);
            Assert.Equal(MnemonicPreference.BELROBEX, host.Set);
            Assert.Equal(new[] { "No connection", "Not saved" }, problems);
        }
    }
}
