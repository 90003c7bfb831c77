using System.Windows.Controls;
using System.Windows.Data;

namespace search_results.Sorter
{
    /// <summary>
    /// Sorting of the results list: ClearSorting puts the rows back in the order the list holds them.
    /// </summary>
    public static class ListViewSorter
    {
        public static void ClearSorting(ListView listView)
        {
            var view = CollectionViewSource.GetDefaultView(listView.ItemsSource) as ListCollectionView;
            if (view != null)
                view.CustomSort = null;
            listView.Items.SortDescriptions.Clear();
        }
    }
}
