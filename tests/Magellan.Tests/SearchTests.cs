/*
 * Tests of the search service against the data behind Browser.Container: counting and listing by
 * keyword and geography, naming series by the mnemonic preference, capping long lists, and
 * searching again within a list of ids. Selections builds the geography and frequency selection
 * model the service takes. UnitedStates, the search for node "121" with no keyword, is shared with
 * the preview and export tests. Node and series ids have meaning only through what the assertions
 * expect of them.
 */
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Threading;
using Browser.Infrastructure;
using GARRALIN.DataInsight.Database.Allatia.Contracts;
using Microsoft.Practices.Unity;
using Models;
using Models.Classification;
using Models.ResultsFilter;
using Models.Timeseries;
using Xunit;

namespace Magellan.Tests
{
    public class SearchTests
    {
        public SearchTests()
        {
            Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
        }

        /// <summary>
        /// The frequency classification is always sent with an empty node list; with no geography
        /// ids nothing is selected at all.
        /// </summary>
        public static SelectionsModel Selections(params string[] geography)
        {
            return new SelectionsModel
            {
                Selections = new List<SelectionModel>
                {
                    new SelectionModel { ClassificationId = ClassificationName.Geography, NodeIds = geography.ToList() },
                    new SelectionModel { ClassificationId = ClassificationName.Frequency, NodeIds = new List<string>() }
                }
            };
        }

        /// <summary>
        /// A null keyword lists everything under the geography node.
        /// </summary>
        public static IResultsModel UnitedStates(IUnityContainer container)
        {
            return container.Resolve<IMagellanSearchService>().Search(null, Selections("121"));
        }

        [Fact]
        public void KeywordAndSelectionsCountThenListTheSeries()
        {
            var search = Browser.Container().Resolve<IMagellanSearchService>();

            // Count and Search agree for the same keyword and node: 5 series, which ResultsCount
            // renders as "5 timeseries".
            Assert.Equal(5UL, search.Count("gross domestic", Selections("120")));
            var results = (ResultsModel)search.Search("gross domestic", Selections("120"));

            Assert.Equal(5, results.Count);
            Assert.Equal("5 timeseries", results.ResultsCount);
            var gdp = results.Series.First();
            Assert.Equal(1001UL, gdp.SeriesId);
            Assert.Equal("GDP", gdp.SeriesName);
            // Each row keeps both mnemonics; with the default preference the displayed name is the
            // GALTAVEX one.
            Assert.Equal("GDP", gdp.GaltavexSeriesName);
            Assert.Equal("USGDP", gdp.BelrobexSeriesName);
            Assert.Equal("QUARTERLY", gdp.Frequency);
            Assert.Equal("QUAR", gdp.FrequencyCode);
            // Under the invariant culture dates print month first, and the last update adds hours
            // and minutes.
            Assert.Equal("01/01/2021", gdp.StartDate.ToString());
            Assert.Equal("10/01/2023", gdp.EndDate.ToString());
            Assert.Equal("03/28/2024 10:15", gdp.LastUpdate.ToString());
            Assert.Equal("US dollars", gdp.Unit);
            Assert.Equal("Billions", gdp.Scale);
            Assert.Equal("Nominal", gdp.RealNominal);
            Assert.Equal("Sum", gdp.Conversion);
            Assert.Equal("Seasonally adjusted", gdp.SeasonalAdjustment);
            Assert.Equal("Federal Statistical Office", gdp.Source);
            Assert.Equal("USECON", gdp.BankNames);
            Assert.Equal("United States", gdp.GeoLocation);
            Assert.Equal("Gross domestic product", gdp.Concept);
            Assert.Equal("Total economy", gdp.Industry);
            Assert.Equal("Historical", gdp.SeriesType);
            Assert.True(gdp.KeyIndicator);
            // A forecast carries its type's code; Canada's series is in another bank.
            Assert.Equal("GDPF.F", results.Series.Single(s => s.SeriesId == 1009).SeriesName);
            Assert.Equal("INTL", results.Series.Single(s => s.SeriesId == 1011).BankNames);
        }

        [Fact]
        public void NamesFollowTheMnemonicPreferenceAndFallBackToTheOtherMnemonic()
        {
            var container = Browser.Container();
            // The preference is set on the profile before searching, so the rows are named with
            // the BELROBEX mnemonic from the start.
            container.Resolve<Models.Profile.IUserProfileModel>().MnemonicPreference = MnemonicPreference.BELROBEX;
            var rows = UnitedStates(container).Series.ToDictionary(s => s.SeriesId);

            Assert.Equal("USGDP", rows[1001].SeriesName);
            // No second mnemonic: the one there is used, whichever is preferred.
            Assert.Equal("FFR", rows[1007].SeriesName);
            Assert.Equal("USIP", rows[1008].GaltavexSeriesName);
            // A row can be renamed afterwards without searching again.
            rows[1001].UpdateSeriesName(MnemonicPreference.GALTAVEX);
            Assert.Equal("GDP", rows[1001].SeriesName);
            // A forecast's name carries its type; its mnemonic does not.
            rows[1009].UpdateSeriesName(MnemonicPreference.GALTAVEX);
            // Only the mnemonic is pinned down; the test checks merely that the displayed name
            // differs from it.
            Assert.NotEqual("GDPF", rows[1009].SeriesName);
            Assert.Equal("GDPF", rows[1009].SeriesMnemonic);
        }

        [Fact]
        public void NothingToSearchForCountsNothingAndALongListIsCut()
        {
            var search = Browser.Container().Resolve<IMagellanSearchService>();
            // A null keyword with no geography selected counts 0 rather than everything.
            Assert.Equal(0UL, search.Count(null, Selections()));

            // Node "100" matches 20 series, but only 15 rows are built; Incomplete and Message say
            // so.
            var everything = search.Search(null, Selections("100"));
            Assert.True(everything.Incomplete);
            Assert.Equal("Only the first 15 of 20 series are listed.", everything.Message);
            Assert.Equal(15, everything.Series.Count);
        }

        [Fact]
        public void SearchWithinResultsKeepsTheMatchingIds()
        {
            var container = Browser.Container();
            var results = UnitedStates(container);
            // The ids are passed as an untyped ArrayList of ulong values.
            var ids = new ArrayList(results.Series.Select(s => s.SeriesId).ToList());

            // The keyword is given in mixed case and still yields three of the listed ids, in
            // ascending order.
            var found = container.Resolve<IMagellanSearchService>().SearchInResults(ids, "UNEMPLOYMENT rate");

            Assert.Equal(new ulong[] { 1004, 1005, 1010 }, found);
            // Putting the found ids on the filter narrows the visible sublist to exactly those
            // three rows.
            results.Filter.SeriesIds = found;
            Assert.Equal(3, results.Filter.CreateSublistOfvisibleTimeseries(results.Series).Count);
        }
    }
}
