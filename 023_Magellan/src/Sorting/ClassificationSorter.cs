/*
 * Sorts a classification in place, choosing the strategy from its runtime type. Trees are sorted
 * recursively, with each node's children ordered by Order and then Name after their own subtrees
 * are sorted. Lists are sorted only when they are frequency lists, by numeric ID from highest to
 * lowest. Any other classification, or a tree with a different ID, is left unchanged.
 */
using System.Collections;
using LANBEFEN.Persistence.Navigation;

namespace Magellan.Sorting
{
    public static partial class ClassificationSorter
    {
        public static void Sort(Classification classification)
        {
            if (classification is ClassificationTree)
            {
                Sort(classification as ClassificationTree);
            }
            else if (classification is ClassificationList)
            {
                Sort(classification as ClassificationList);
            }
        }

        static void Sort(ClassificationTree classification)
        {
            // Magellan sorts only the navigation tree with id == 2
            if (classification.ID == 2)
            {
                SortNode(classification.root);
            }
        }

        static void Sort(ClassificationList classification)
        {
            // Only ClassificationListFrequency lists are reordered; other lists keep their
            // existing order.
            if (classification is Proxy.ClassificationListFrequency)
            {
                classification.list.Sort(new FrequencyHighToLow());
            }
        }

        static void SortNode(ClassificationNode node)
        {
            SortNode(node, new ByCategoryOrderCategoryThenAlpabetically());
        }

        static void SortNode(ClassificationNode node, IComparer comparer)
        { 
            var children = node.children;
            // A node with no children collection ends the recursion.
            if (children == null)
            {
                return;
            }

            foreach (var child in children)
            {
                // Sort grand children first; sort children later (bottom up)
                SortNode((ClassificationNode)child, comparer);
            }

            children.Sort(comparer);
        }

        class ByCategoryOrder : IComparer
        {
            public int Compare(object object1, object object2)
            {
                IClassificationNodeForBuildClassification x = (IClassificationNodeForBuildClassification)object1;
                IClassificationNodeForBuildClassification y = (IClassificationNodeForBuildClassification)object2;
                return (int)x.Order - (int)y.Order;
            }
        }

        /// <summary>
        /// Sorts frequency list items by their ID parsed as an int, highest first. Example: IDs "3"
        /// and "10" give 3.CompareTo(10) = -1, which is negated to 1, so "10" sorts ahead of "3".
        /// </summary>
        class FrequencyHighToLow : IComparer
        {
            public int Compare(object frequencyListItem1, object frequencyListItem2)
            {
                var x = IsValidSortableFrequencyINode(frequencyListItem1, "frequencyListItem1");
                var y = IsValidSortableFrequencyINode(frequencyListItem2, "frequencyListItem2");

                return -x.CompareTo(y);
            }

            /// <summary>
            /// Validates and converts one item: null throws ArgumentNullException, a non-INode
            /// throws ArgumentException, and the ID check reports its failures under a name such as
            /// "frequencyListItem1.ID".
            /// </summary>
            private static int IsValidSortableFrequencyINode(object frequencyListItem, string paramName)
            {
                if (frequencyListItem == null)
                {
                    throw new System.ArgumentNullException(paramName);
                }

                INode node = frequencyListItem as INode;

                if (node == null)
                {
                    throw new System.ArgumentException("This comparer accepts only INode elements", paramName);
                }

                return IsValidFrequencyINodeId(paramName + ".ID", node.ID);
            }

            /// <summary>
            /// A null ID throws ArgumentNullException, and text that int.TryParse rejects (for
            /// example "abc", or a number beyond int range) throws ArgumentException, so one bad
            /// item makes the whole sort fail.
            /// </summary>
            private static int IsValidFrequencyINodeId(string paramName, string id)
            {
                if (id == null)
                {
                    throw new System.ArgumentNullException(paramName);
                }

                int value;
                if (!int.TryParse(id, out value))
                {
                    throw new System.ArgumentException("INode ID is not a valid int number", paramName);
                }

                return value;
            }
        }
    }
}
