/*
 * Extends the non-generic IComparer with a sort key name and a ListSortDirection.
 */
using System.Collections;
using System.ComponentModel;

namespace Models.Timeseries.Comparer
{
    public interface IListViewCustomComparer : IComparer
    {
        string SortBy { get; set; }
        ListSortDirection SortDirection { get; set; }
    }
}
