/*
 * Base for list sorting. The untyped IComparer entry casts both arguments to T and hands them to
 * the typed Compare that subclasses write, which reads SortBy and SortDirection.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Diagnostics;
using Models.Timeseries.Attributes;

namespace Models.Timeseries.Comparer
{
    public abstract class ListViewCustomComparer<T> : IComparer, IListViewCustomComparer
        where T : class
    {

        public abstract int Compare(T x, T y);

        public string SortBy
        {
            get { return sortBy; }
            set { sortBy = value; }
        }
        private string sortBy = string.Empty;

        public ListSortDirection SortDirection
        {
            get { return direction; }
            set { direction = value; }
        }
        /// <summary>
        /// Defaults to Ascending, the enum's zero value.
        /// </summary>
        private ListSortDirection direction;

        #region IComparer Members
        public int Compare(Object x, Object y)
        {
            T lhs = x as T;
            T rhs = y as T;

            // An argument that is null or not a T makes the pair compare as equal after a trace
            // message.
            if (lhs == null || rhs == null)
            {
                Trace.Write("either x or y is null in compare(x,y)");
                return 0;
            }

            return Compare(lhs, rhs);
        }
        #endregion

    }
}
