/*
 * Checks the results-screen models over the ten rows that SearchTests.UnitedStates returns through
 * a container. Visible resets a filter, applies one change and lists the ids of the rows that
 * still pass. Other tests check change notices from ResultsFilter and ColumnsVisibility, the sort
 * order of TimeseriesModelComparer, and the messages and limits of SearchModelValidator. The last
 * test checks how ResultsModel counts, selects and clears rows. Rows is static, so flags that one
 * test sets on a row object stay set for any later test that reads it.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using Models;
using Models.ResultsColumns;
using Models.ResultsFilter;
using Models.Timeseries;
using Models.Timeseries.Attributes;
using Models.Timeseries.Comparer;
using Xunit;

namespace Magellan.Tests
{
    /// <summary>The models the results screen rests on, over the rows of a search.</summary>
    public class ModelsTests
    {
        /// <summary>
        /// Loaded once for the class, so every test works on the same row objects.
        /// </summary>
        private static readonly List<ITimeseriesModel> Rows = SearchTests.UnitedStates(Browser.Container()).Series.ToList();

        private static ulong[] Visible(Action<ResultsFilter> set)
        {
            var filter = new ResultsFilter();
            // ResetFilters puts every flag at its default first, so each call starts from the same
            // state before its one change.
            filter.ResetFilters();
            set(filter);
            return Rows.Where(filter.Visible).Select(r => r.SeriesId).ToArray();
        }

        [Fact]
        public void FiltersCombineWithinAndAcrossTheirGroups()
        {
            // With the defaults, all ten rows pass.
            Assert.Equal(10, Visible(f => { }).Length);
            Assert.Equal(new ulong[] { 1001, 1002, 1004, 1006, 1008, 1010 }, Visible(f => f.SA = true));
            Assert.Equal(new ulong[] { 1003, 1005, 1007, 1009 }, Visible(f => f.NSA = true));
            // Flags in one group widen the result (Real with Nominal shows all ten rows), while
            // flags in different groups narrow it (SA with Real leaves four).
            Assert.Equal(new ulong[] { 1002, 1004, 1008, 1010 }, Visible(f => { f.SA = true; f.Real = true; }));
            Assert.Equal(10, Visible(f => { f.Real = true; f.Nominal = true; }).Length);
            // The archived series is the discontinued one.
            Assert.Equal(new ulong[] { 1001, 1002, 1003, 1004, 1005, 1006, 1007, 1008, 1009 }, Visible(f => f.Discontinued = false));
        }

        [Fact]
        public void FiltersChangedTellsWhetherAnyFlagLeftItsDefault()
        {
            var filter = new ResultsFilter();
            var changes = new List<string>();
            // The notices are recorded in order, including any that the first reset raises.
            filter.PropertyChanged += (s, e) => changes.Add(e.PropertyName);
            filter.ResetFilters();
            Assert.False(filter.FiltersChanged);

            filter.Nominal = true;
            Assert.True(filter.FiltersChanged);
            filter.ResetFilters();
            Assert.False(filter.FiltersChanged);
            // The first reset of a new filter announces only Discontinued, with no FiltersChanged;
            // each later flag change is followed by a FiltersChanged notice.
            Assert.Equal(new[] { "Discontinued", "Nominal", "FiltersChanged", "Nominal", "FiltersChanged" }, changes);
        }

        [Fact]
        public void EveryColumnFlagAnnouncesItself()
        {
            var columns = new ColumnsVisibility();
            var announced = new List<string>();
            columns.PropertyChanged += (s, e) => announced.Add(e.PropertyName);
            var flags = typeof(IColumnsVisibility).GetProperties();

            foreach (var flag in flags)
            {
                // Each of the 19 flags starts true.
                Assert.True((bool)flag.GetValue(columns));
                flag.SetValue(columns, false);
                // Setting false a second time must raise no notice, so the announced names equal
                // the flag names once each, in order.
                flag.SetValue(columns, false);
            }

            Assert.Equal(19, flags.Length);
            Assert.Equal(flags.Select(f => f.Name), announced);
        }

        [Fact]
        public void ComparerSortsByTheNamedColumnInEitherDirection()
        {
            var rows = Rows.Cast<TimeseriesModel>().ToList();
            var comparer = new TimeseriesModelComparer { SortBy = "SeriesName", SortDirection = ListSortDirection.Ascending };

            // Rows with equal names, such as the two GDP rows, may land in either order; their
            // names still read the same.
            rows.Sort(comparer.Compare);
            Assert.Equal("CPI, FFR, GDP, GDP, GDPF.F, GDPR, UR, UR, URO.ARCH, USIP", string.Join(", ", rows.Select(r => r.SeriesName)));
            comparer.SortBy = "StartDate";
            comparer.SortDirection = ListSortDirection.Descending;
            rows.Sort(comparer.Compare);
            Assert.Equal(new DateTime(2024, 1, 1), rows.First().StartDate.Value);
            Assert.Equal(new DateTime(2015, 1, 1), rows.Last().StartDate.Value);
            // An unknown column name and an argument that is not a row both compare as equal
            // rather than throwing.
            comparer.SortBy = "Colour";
            Assert.Equal(0, comparer.Compare(rows[0], rows[1]));
            Assert.Equal(0, comparer.Compare("not a row", rows[1]));
        }

        [Fact]
        public void ValidatorNeedsAGeographyAndForSeveralASource()
        {
            var validator = new SearchModelValidator();

            // With nothing selected, the given default message comes back; a null result means the
            // selection passes.
            Assert.Equal("Pick filters", validator.FiltersSelectionIsValidMessage(0, 0, "Pick filters"));
            Assert.Equal("Select at least one Geography node", validator.FiltersSelectionIsValidMessage(0, 2, "Pick filters"));
            Assert.Null(validator.FiltersSelectionIsValidMessage(1, 0, "Pick filters"));
            Assert.Equal("Select at least one Source node", validator.FiltersSelectionIsValidMessage(2, 0, "Pick filters"));
            Assert.True(validator.FiltersSelectionIsValid(2, 1));
            Assert.False(validator.FiltersSelectionIsValid(2, 0));
            Assert.False(validator.KeywordIsValid("Type your keyword", "Type your keyword"));
            Assert.False(validator.KeywordIsValid("  ", "Type your keyword"));
            Assert.True(validator.KeywordIsValid("gdp", "Type your keyword"));
            // 3000 is accepted, while 3001 and 0 are refused.
            Assert.True(validator.IsValid(3000));
            Assert.False(validator.IsValid(3001));
            Assert.False(validator.IsValid(0));
        }

        [Fact]
        public void ResultsModelCountsItsRowsAndClearsTheSelection()
        {
            var results = new ResultsModel(new ResultsFilter()) { Series = new System.Collections.ObjectModel.ObservableCollection<ITimeseriesModel>(Rows) };
            var announced = new List<string>();
            results.PropertyChanged += (s, e) => announced.Add(e.PropertyName);
            ((TimeseriesModel)Rows[0]).PropertyChanged += (s, e) => announced.Add("row " + e.PropertyName);
            results.SearchedKeyword = " rate ";
            Rows[0].IsChecked = true;
            Rows[0].IsSelected = true;
            results.SeriesSelected.Execute(Rows[1]);
            // A focus value that is not a row is accepted without throwing.
            results.SetFocusedItem("not a row");

            // The count names the keyword trimmed of its surrounding spaces.
            Assert.Equal("10 timeseries for rate", results.ResultsCount);
            Assert.True(results.ShowClearButton);
            Assert.Contains("ShowClearButton", announced);
            // Only the first row, the one with IsChecked set, counts as checked.
            Assert.Single(results.CheckedSeries);
            Assert.True(results.IsSelection);
            results.ClearSelection();
            // Row 0 raised two IsChecked notices: one when it was checked above and one when
            // ClearSelection unchecked it.
            Assert.Equal(2, announced.Count(a => a == "row IsChecked"));
            Assert.Empty(results.CheckedSeries);
            Assert.False(results.IsSelection);
        }
    }
}
