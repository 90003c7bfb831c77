/*
 * Orders classification nodes by their Order value and then by Name, using ordinal
 * (culture-independent, case-sensitive) comparison, for use with non-generic sorting.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using LANBEFEN.Persistence.Navigation;

namespace Magellan.Sorting
{
    public class ByCategoryOrderCategoryThenAlpabetically : IComparer
    {
        public int Compare(Object x, Object y)
        {
            // Null arguments throw, while any pair where either item is not a ClassificationNode
            // compares as equal.
            if (x == null)
                throw new ArgumentNullException("x");
            if (y == null)
                throw new ArgumentNullException("y");
            
            if (x is ClassificationNode && y is ClassificationNode)
                return Compare(x as ClassificationNode, y as ClassificationNode);

            return 0;
        }

        internal static int Compare(ClassificationNode x, ClassificationNode y)
        {
            // Example: Order 1 "b" against Order 1 "a" gives a positive result, and ordinal
            // comparison puts "Z" before "a".
            if (x.Order != y.Order)
                return x.Order.CompareTo(y.Order);
            return String.CompareOrdinal(x.Name, y.Name);
        }



    }
}
