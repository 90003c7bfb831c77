using System.Collections.Generic;
using System.Collections.ObjectModel;
using Models.Classification;
using Models.Selection;

namespace keyword_search_new.Selections
{
    /// <summary>
    /// Gathers the ticked part of a classification tree under a main node named after the
    /// classification: a ticked node with children stands for all of them, a partly ticked node
    /// brings its ticked descendants, and hidden nodes are left out. Null when nothing is ticked.
    /// </summary>
    public class SelectionsCollector : ISelectionsCollector
    {
        public SelectedNode CollectSelections(ObservableCollection<ClassificationItemModel> classificationItems, string parentName)
        {
            var mainNode = new SelectedNode(parentName);
            Collect(classificationItems, mainNode);
            return mainNode.HasChildren ? mainNode : null;
        }

        private static void Collect(IEnumerable<ClassificationItemModel> items, SelectedNode parent)
        {
            if (items == null)
                return;

            foreach (var item in items)
            {
                if (item == null || item.Visibility == Visibility.Collapsed)
                    continue;

                if (item.IsChecked)
                {
                    var node = new SelectedNode(item) { AllChildrenSelected = item.Children != null && item.Children.Count > 0 };
                    parent.Children.Add(node);
                }
                else if (item.DescendantsChecked == ClassificationItemModel.EDescendantsChecked.Some)
                {
                    var node = new SelectedNode(item);
                    Collect(item.Children, node);
                    if (node.HasChildren)
                        parent.Children.Add(node);
                }
            }
        }
    }
}
