/*
 * Declares recursive operations over ClassificationItemModel trees: collecting selected node ids
 * as strings, applying visibility from a list of node ids, and setting or counting checked state.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace Models.Classification
{
    public interface ITreeHelper
    {
        List<string> CollectSelectedNodesRecursive(IEnumerable<ClassificationItemModel> classificationItemModel);
        void ApplyNodesVisibility(ObservableCollection<ClassificationItemModel> classification, List<string> listOfVisibleNodesId);
        void SetIsCheckedRecursive(IEnumerable<ClassificationItemModel> classificationItemModels, bool isCheckedNewValue);
        int CountCheckedNodesRecursively(IEnumerable<ClassificationItemModel> items);
    }
}
