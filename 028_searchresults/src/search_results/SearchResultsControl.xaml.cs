using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using Browser.Infrastructure;
using GARRALIN.DataInsight.Database.Allatia.Contracts;
using Microsoft.Practices.Prism.Regions;
using search_results.Sorter;

namespace search_results
{
    public partial class SearchResultsControl : UserControl, IResultsView
    {
        /// <summary>
        /// Store last column width kind.
        /// </summary>
        private GridLength _detailsPaneWidthLast;
        /// <summary>
        /// Store last result view actual width (before alignment up to minimal width of series graph view).
        /// </summary>
        private double _resultsViewActualWidthLast;
        /// <summary>
        /// Store last actual width of series graph view (before alignment up to minimal width of series graph view).
        /// </summary>
        private double _detailsPaneActualWidthLast;
        /// <summary>
        /// Store last minimal width of series graph view.
        /// </summary>
        private double _detailsPaneMinWidthLast;

        /// <summary>
        /// Initializes a new instance of the <see cref="SearchResultsControl"/> class.
        /// </summary>
        public SearchResultsControl()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Gets or sets the view model for this view.
        /// </summary>
        /// <value>The view model.</value>
        public IViewModel ViewModel
        {
            // The getter casts to IResultsViewModel. If DataContext is set to some other type,
            // reading ViewModel throws.
            get { return (IResultsViewModel)DataContext; }
            set { DataContext = value; }
        }

        /// <summary>
        /// Method to reset sorting.
        /// </summary>
        public void ClearSorting()
        {
            // This resets any column sorting on the list view.
            ListViewSorter.ClearSorting(lvSeriesList);
        }

        #region IView Members

        /// <summary>
        /// Called when the view has been navigated to.
        /// </summary>
        /// <param name="navigationContext">The navigation context.</param>
        public void OnNavigatedTo(NavigationContext navigationContext)
        {
            // do nothing
        }

        /// <summary>
        /// Called when the region is no longer the active region within its region manager.
        /// </summary>
        /// <param name="navigationContext">The navigation context.</param>
        public void OnNavigatedFrom(NavigationContext navigationContext)
        {
            // do nothing
        }

        /// <summary>
        /// Indicates whether this navigator is the target for the navigation.
        /// </summary>
        /// <param name="navigationContext">The navigation context.</param>
        /// <returns>
        /// <value>TRUE</value>always.
        /// </returns>
        public bool IsNavigationTarget(NavigationContext navigationContext)
        {
            // This view is reused for every navigation request instead of a new one being created.
            return true;
        }

        #endregion

        /// <summary>
        /// Handles on user submenu open.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="RoutedEventArgs"/> instance containing the event data.</param>
        private void BtnFiltersClick(object sender, RoutedEventArgs e)
        {
            // Whenever the menu is closed from a click inside the menu itself or the menu
            // item, its value resets before this event is called
            menuSeriesTypeHeader.IsSubmenuOpen = !menuSeriesTypeHeader.IsSubmenuOpen;
        }

        private void ListViewMouseUp(object sender, MouseButtonEventArgs e)
        {
            object model = GetListItemModel(e.OriginalSource as DependencyObject);
            // Clicks or keys outside any row give null, and the focused item is left unchanged.
            if (model != null)
            {
                ((IResultsViewModel)ViewModel).Results.SetFocusedItem(model);
            }
        }

        private void LvSeriesListKeyUp(object sender, KeyEventArgs e)
        {
            object model = GetListItemModel(e.OriginalSource as DependencyObject);
            if (model != null)
            {
                ((IResultsViewModel)ViewModel).Results.SetFocusedItem(model);
            }
        }

        /// <summary>
        /// Gets associated model of the selected list view row.
        /// </summary>
        /// <param name="dep">The sender of the event.</param>
        /// <returns>Model of the selected list view row.</returns>
        private object GetListItemModel(DependencyObject dep)
        {
            // iteratively traverse the visual tree upwards looking for the clicked row
            while (dep != null && !(dep is ListViewItem))
            {
                dep = VisualTreeHelper.GetParent(dep);
            }

            // ItemFromContainer maps the row container back to the bound data item.
            return dep != null ? lvSeriesList.ItemContainerGenerator.ItemFromContainer(dep)
                               : null;
        }

        /// <summary>
        /// Handles on user submenu open.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="RoutedEventArgs"/> instance containing the event data.</param>
        private void BtnColumnsClick(object sender, RoutedEventArgs e)
        {
            // Whenever the menu is closed from a click inside the menu itself or the menu
            // item, its value resets before this event is called
            menuColumnsHeader.IsSubmenuOpen = !menuColumnsHeader.IsSubmenuOpen;
        }

        /// <summary>
        /// Handles on details pane size changed, up to minimal width and hiding.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="SizeChangedEventArgs"/> instance containing the event data.</param>
        private void DetailsPaneSizeChanged(object sender, SizeChangedEventArgs e)
        {
            ColumnDefinition detailsPane = LayoutRoot_Copy.ColumnDefinitions[0];
            // While the pane is hidden, MinWidth is at most 1.0. Any width change, such as a drag
            // on the splitter, is forced back to zero so the pane stays closed.
            if (detailsPane.MinWidth <= 1.0)
            {
                if (e.WidthChanged)
                {
                    detailsPane.Width = new GridLength(0.0);
                    e.Handled = true;
                }
            }
            else
            {
                // While the pane is shown, it is never allowed to go narrower than its minimum.
                // The width is set to one pixel over MinWidth, and the unit type saved when the
                // pane was last hidden is reused.
                if (e.NewSize.Width < detailsPane.MinWidth)
                {
                    detailsPane.Width = new GridLength(detailsPane.MinWidth + 1.0, _detailsPaneWidthLast.GridUnitType);
                }
            }
        }

        /// <summary>
        /// Set visibility of details pane tools.
        /// </summary>
        public void ToggleVisibilityOfDetailsPane()
        {
            IResultsViewModel resultViewModel = ViewModel as IResultsViewModel;
            ColumnDefinition detailsPane = LayoutRoot_Copy.ColumnDefinitions[0];
            // A MinWidth above 1.0 is what marks the pane as shown. Hiding sets MinWidth to 0.0,
            // so the next call takes the restore branch.
            if (detailsPane.MinWidth > 1.0)
            {
                // These four values must be saved before MinWidth and Width are zeroed below,
                // because the restore branch reads them back.
                _detailsPaneMinWidthLast = detailsPane.MinWidth;
                _detailsPaneActualWidthLast = detailsPane.ActualWidth;
                _resultsViewActualWidthLast = LayoutRoot_Copy.ActualWidth;
                _detailsPaneWidthLast = detailsPane.Width;
                detailsPane.MinWidth = 0.0;
                detailsPane.Width = new GridLength(0.0);
                if (resultViewModel != null)
                {
                    resultViewModel.IsExpanded = false;
                }
                DetailsExpander.Cursor = Cursors.Arrow;
            }
            else
            {
                double width = _detailsPaneWidthLast.Value;
                // The scaling only runs when a real width was saved and the old area width is
                // non-zero, which keeps the division above from dividing by zero. Otherwise the
                // saved width value is reused as it is.
                if (_detailsPaneWidthLast.Value > 1.0 && _resultsViewActualWidthLast > 0.0)
                {
                    // Scales the saved pane width by how much the results area has grown or shrunk
                    // since the pane was hidden, so the pane keeps its share of the space.
                    // Example: a 300 wide pane in a 1000 wide area, reopened in a 1500 wide area,
                    // becomes 300 * 1500 / 1000 = 450.
                    width = (_detailsPaneActualWidthLast * LayoutRoot_Copy.ActualWidth) / _resultsViewActualWidthLast;
                }
                detailsPane.Width = new GridLength(width, _detailsPaneWidthLast.GridUnitType);
                // Width is set before MinWidth is restored so that DetailsPaneSizeChanged already
                // sees the pane as shown when the new size arrives.
                detailsPane.MinWidth = _detailsPaneMinWidthLast;
                if (resultViewModel != null)
                {
                    resultViewModel.IsExpanded = true;
                }
                DetailsExpander.Cursor = Cursors.SizeWE;
            }
        }

        /// <summary>
        /// Set columns order.
        /// </summary>
        /// <param name="columnsToReorder">List of columns that require to be reordered.</param>
        public void SetColumnsOrder(IList<TimeSeriesAttribute> columnsToReorder)
        {
            if (columnsToReorder != null && columnsToReorder.Count > 0)
            {
                // The attributes are walked from last to first, and each one is moved to index 0.
                // After the loop, the first attribute in the list ends up leftmost and the others
                // follow in list order. Columns not in the list keep their relative order to the
                // right.
                for (Int32 columnsOrder = columnsToReorder.Count - 1; columnsOrder >= 0; columnsOrder--)
                {
                    Int32 columnIndex = GetCurrentIndexOfColumn(columnsToReorder[columnsOrder]);
                    // An index of 0 means the column is already first, so no move is needed. An
                    // index of -1 means the column was not found, and the attribute is skipped.
                    if (columnIndex > 0)
                    {
                       ResultsGrid.Columns.Move(columnIndex, 0);
                    }
                }
            }
        }

        /// <summary>
        /// Gets current index of the column.
        /// </summary>
        /// <param name="attribute">Time series attribute.</param>
        /// <returns>Index of the grid view column.</returns>
        private Int32 GetCurrentIndexOfColumn(TimeSeriesAttribute attribute)
        {
            GridViewColumn result = null;
            // An attribute with no matching case leaves result null. IndexOf then returns -1, and
            // callers treat that as "no column".
            switch (attribute)
            {
                case TimeSeriesAttribute.Name:
                    result = SeriesNameColumn;
                    break;
                case TimeSeriesAttribute.Banks:
                    result = BanksColumn;
                    break;
                case TimeSeriesAttribute.Concept:
                    result = ConceptColumn;
                    break;
                case TimeSeriesAttribute.Conversion:
                    result = ConversionColumn;
                    break;
                case TimeSeriesAttribute.EndDate:
                    result = EndDateColumn;
                    break;
                case TimeSeriesAttribute.Frequency:
                    result = FrequencyColumn;
                    break;
                case TimeSeriesAttribute.GeoLocation:
                    result = GeoLocationColumn;
                    break;
                case TimeSeriesAttribute.Industry:
                    result = IndustryColumn;
                    break;
                case TimeSeriesAttribute.LastUpdate:
                    result = LastUpdateColumn;
                    break;
                case TimeSeriesAttribute.RealNominal:
                    result = RealNominalColumn;
                    break;
                case TimeSeriesAttribute.Scale:
                    result = ScaleColumn;
                    break;
                case TimeSeriesAttribute.SeasonalAdjustment:
                    result = SeasonalAdjustmentColumn;
                    break;
                case TimeSeriesAttribute.SeriesType:
                    result = SeriesTypeColumn;
                    break;
                case TimeSeriesAttribute.ShortLabel:
                    result = ShortLabelColumn;
                    break;
                case TimeSeriesAttribute.Source:
                    result = SourceColumn;
                    break;
                case TimeSeriesAttribute.StartDate:
                    result = StartDateColumn;
                    break;
                case TimeSeriesAttribute.Unit:
                    result = UnitColumn;
                    break;
            }
            return ResultsGrid.Columns.IndexOf(result);
        }

        /// <summary>
        /// Stores order of the columns.
        /// </summary>
        public void StoreColumnsOrder()
        {
            // Keying by current column index makes Values come out in left-to-right display order,
            // whatever order the columns are checked in. Each column object sits at one distinct
            // index, so Add never meets a duplicate key.
            SortedDictionary<Int32, TimeSeriesAttribute> orderByIndex = new SortedDictionary<Int32, TimeSeriesAttribute>();
            Int32 indexOfColumn = ResultsGrid.Columns.IndexOf(SeriesNameColumn);
            if (indexOfColumn >= 0)
            {
                orderByIndex.Add(indexOfColumn, TimeSeriesAttribute.Name);
            }
            indexOfColumn = ResultsGrid.Columns.IndexOf(BanksColumn);
            if (indexOfColumn >= 0)
            {
                orderByIndex.Add(indexOfColumn, TimeSeriesAttribute.Banks);
            }
            indexOfColumn = ResultsGrid.Columns.IndexOf(ConceptColumn);
            if (indexOfColumn >= 0)
            {
                orderByIndex.Add(indexOfColumn, TimeSeriesAttribute.Concept);
            }
            indexOfColumn = ResultsGrid.Columns.IndexOf(ConversionColumn);
            if (indexOfColumn >= 0)
            {
                orderByIndex.Add(indexOfColumn, TimeSeriesAttribute.Conversion);
            }
            indexOfColumn = ResultsGrid.Columns.IndexOf(EndDateColumn);
            if (indexOfColumn >= 0)
            {
                orderByIndex.Add(indexOfColumn, TimeSeriesAttribute.EndDate);
            }
            indexOfColumn = ResultsGrid.Columns.IndexOf(FrequencyColumn);
            if (indexOfColumn >= 0)
            {
                orderByIndex.Add(indexOfColumn, TimeSeriesAttribute.Frequency);
            }
            indexOfColumn = ResultsGrid.Columns.IndexOf(GeoLocationColumn);
            if (indexOfColumn >= 0)
            {
                orderByIndex.Add(indexOfColumn, TimeSeriesAttribute.GeoLocation);
            }
            indexOfColumn = ResultsGrid.Columns.IndexOf(IndustryColumn);
            if (indexOfColumn >= 0)
            {
                orderByIndex.Add(indexOfColumn, TimeSeriesAttribute.Industry);
            }
            indexOfColumn = ResultsGrid.Columns.IndexOf(LastUpdateColumn);
            if (indexOfColumn >= 0)
            {
                orderByIndex.Add(indexOfColumn, TimeSeriesAttribute.LastUpdate);
            }
            indexOfColumn = ResultsGrid.Columns.IndexOf(RealNominalColumn);
            if (indexOfColumn >= 0)
            {
                orderByIndex.Add(indexOfColumn, TimeSeriesAttribute.RealNominal);
            }
            indexOfColumn = ResultsGrid.Columns.IndexOf(ScaleColumn);
            if (indexOfColumn >= 0)
            {
                orderByIndex.Add(indexOfColumn, TimeSeriesAttribute.Scale);
            }
            indexOfColumn = ResultsGrid.Columns.IndexOf(SeasonalAdjustmentColumn);
            if (indexOfColumn >= 0)
            {
                orderByIndex.Add(indexOfColumn, TimeSeriesAttribute.SeasonalAdjustment);
            }
            indexOfColumn = ResultsGrid.Columns.IndexOf(SeriesTypeColumn);
            if (indexOfColumn >= 0)
            {
                orderByIndex.Add(indexOfColumn, TimeSeriesAttribute.SeriesType);
            }
            indexOfColumn = ResultsGrid.Columns.IndexOf(ShortLabelColumn);
            if (indexOfColumn >= 0)
            {
                orderByIndex.Add(indexOfColumn, TimeSeriesAttribute.ShortLabel);
            }
            indexOfColumn = ResultsGrid.Columns.IndexOf(SourceColumn);
            if (indexOfColumn >= 0)
            {
                orderByIndex.Add(indexOfColumn, TimeSeriesAttribute.Source);
            }
            indexOfColumn = ResultsGrid.Columns.IndexOf(StartDateColumn);
            if (indexOfColumn >= 0)
            {
                orderByIndex.Add(indexOfColumn, TimeSeriesAttribute.StartDate);
            }
            indexOfColumn = ResultsGrid.Columns.IndexOf(UnitColumn);
            if (indexOfColumn >= 0)
            {
                orderByIndex.Add(indexOfColumn, TimeSeriesAttribute.Unit);
            }

            // The list holds only the columns found in the grid, ordered from left to right.
            List<TimeSeriesAttribute> orderList = new List<TimeSeriesAttribute>(orderByIndex.Values);
            ((IResultsViewModel)ViewModel).StoreColumnsOrder(orderList);
        }

        /// <summary>
        /// Set focus to the list view.
        /// </summary>
        public void ActivateListView()
        {
            lvSeriesList.Focus();
        }

        private void BtnSeriesNameClick(object sender, RoutedEventArgs e)
        {
            // The submenu is toggled by hand so the button both opens and closes it.
            menuSeriesNameHeader.IsSubmenuOpen = !menuSeriesNameHeader.IsSubmenuOpen;
        }

        /// <summary>
        /// Hadle when header column visibility changed.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="System.Windows.DependencyPropertyChangedEventArgs"/> instance containing the event data.</param>
        private void GridViewColumnHeaderIsVisibleChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            SetColumnWidth(sender);
        }

        /// <summary>
        /// Hadle when header column loaded.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="System.Windows.RoutedEventArgs"/> instance containing the event data.</param>
        private void GridViewColumnHeaderLoaded(object sender, RoutedEventArgs e)
        {
            SetColumnWidth(sender);
        }

        /// <summary>
        /// This runs both when a header is loaded and when its visibility changes, so the column
        /// width always matches the header's visibility.
        /// </summary>
        private static void SetColumnWidth(object sender)
        {
            var header = sender as GridViewColumnHeader;
            if (header != null)
            {
                // A collapsed header gets a column width of 0 so the column takes no space.
                // Clearing the width on a visible header removes the local value so the column can
                // size itself again.
                if (header.Visibility == Visibility.Collapsed)
                {
                    header.Column.Width = 0.0;
                }
                else
                {
                    header.Column.ClearValue(GridViewColumn.WidthProperty);
                }
            }
        }

        /// <summary>
        /// Visible columns are saved once, when the Columns menu closes, and not on each toggle.
        /// </summary>
        private void MenuColumnsHeaderSubmenuClosed(object sender, RoutedEventArgs e)
        {
            IResultsViewModel resultViewModel = ViewModel as IResultsViewModel;
            if (resultViewModel != null)
            {
                resultViewModel.StoreVisibleColumns();
            }
        }

        /// <summary>
        /// Mouses up on the columns header.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="MouseButtonEventArgs"/> instance containing the event data.</param>
        private void GridViewColumnHeaderMouseUp(object sender, MouseButtonEventArgs e)
        {
            // A mouse-up on a header can end a column drag, so the order is saved after every
            // header click.
            StoreColumnsOrder();
        }
    }
}
