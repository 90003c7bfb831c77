/*
 * Contract that gathers selections from classification items into one SelectedNode under the given
 * parent name.
 */
using System.Collections.ObjectModel;
using Models.Classification;
using Models.Selection;

namespace keyword_search_new.Selections
{
    public interface ISelectionsCollector
    {
        SelectedNode CollectSelections(ObservableCollection<ClassificationItemModel> classificationItems, string parentName);
    }
}
