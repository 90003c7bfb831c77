/*
 * Walks ClassificationItemModel trees for three jobs. It collects checked ids. It shows only nodes
 * whose ids are listed, stashing branches left with no visible child. It sets or counts checks.
 * Every walk skips null entries and treats a null collection as empty.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;

namespace Models.Classification
{
    public class TreeHelper : ITreeHelper
    {
        /// <summary>
        /// Pre-order, so a checked node's id comes before its descendants'. It descends only where
        /// DescendantsChecked is Some, so unmarked branches are never read.
        /// </summary>
        public List<string> CollectSelectedNodesRecursive(IEnumerable<ClassificationItemModel> classificationItemModel)
        {
            var selectedNodes = new List<string>();

            if (classificationItemModel == null) return selectedNodes;
            
            foreach (var node in from x in classificationItemModel where x != null select x)
            {
                if (node.IsChecked) selectedNodes.Add(node.Id);

                if (node.Children != null && node.DescendantsChecked != ClassificationItemModel.EDescendantsChecked.None)
                {
                    var children = CollectSelectedNodesRecursive(node.Children);
                    selectedNodes.AddRange(children);
                }
            }
            return selectedNodes;
        }

        public void  ApplyNodesVisibility(ObservableCollection<ClassificationItemModel> classificationNodes, List<string> listOfVisibleNodesId)
        {
            ApplyNodesVisibility(classificationNodes, ListToDictionary(listOfVisibleNodesId));
            
        }

        /// <summary>
        /// Returns true when no entry at this level is visible, telling the caller to back up those
        /// children. Example: children A and B with only A listed give 1 of 2 invisible, so they
        /// stay; with neither listed it is 2 of 2. Null entries count toward Count but never as
        /// invisible, so they keep the result false. An empty level returns true, which
        /// BackupChildren ignores.
        /// </summary>
        private static bool ApplyNodesVisibility(ObservableCollection<ClassificationItemModel> classificationNodes, IDictionary<string, bool> listOfVisibleNodesId)
        {

            if (classificationNodes == null) return false;
            
            var invisibleCount = 0;

            foreach (var node in (from x in classificationNodes where x != null select x))
            {
                var isVisible = listOfVisibleNodesId.ContainsKey(node.Id);
                if (isVisible)
                {
                    // Hidden children come back first so they are judged again against the new
                    // list; unlisted nodes are not descended into.
                    node.RestoreChildren();
                    var removeChildren = ApplyNodesVisibility(node.Children, listOfVisibleNodesId);
                    
                    if (removeChildren)
                        node.BackupChildren();
                }
                else
                {
                    invisibleCount++;
                }
                
                node.IsVisible = isVisible;
            }

            return invisibleCount == classificationNodes.Count;
        }
        
        public void SetIsCheckedRecursive(IEnumerable<ClassificationItemModel> classificationItemModels, bool isCheckedNewValue)
        {
            if (classificationItemModels == null) return;
            foreach (var item in classificationItemModels.Where(item => item != null))
            {
                // Uses the raw setter, so no worker starts per node and no parent is recomputed.
                item.IsCheckedWithoutParentUpdating = isCheckedNewValue;
                SetIsCheckedRecursive(item.Children, isCheckedNewValue);
            }
        }
        
        public int CountCheckedNodesRecursively(IEnumerable<ClassificationItemModel> items)
        {
            if (items == null) return 0;

            // A Collapsed node adds nothing, and neither does its subtree. Example: a visible
            // checked node with two visible checked children counts 1 + 2 = 3.
            return items.Count(x => x != null && x.IsChecked && x.Visibility == Visibility.Visible) +
                   items.Sum(item => item != null && item.Visibility==Visibility.Visible ? CountCheckedNodesRecursively(item.Children) : 0);
        }

        private static Dictionary<string, bool> ListToDictionary(IEnumerable<string> listOfVisibleNodesId)
        {
            var dict = new Dictionary<string, bool>();
            // The Where runs lazily as the loop adds keys, so a repeat is skipped: a, b, a gives
            // keys a and b. Only the keys are read.
            foreach (var s in listOfVisibleNodesId.Where(s => !dict.ContainsKey(s)))
            {
                dict.Add(s, true);
            }
            return dict;
        }
    }
}
