/*
 * Contract that turns a classification item collection, together with a name and branch name, into
 * a list of WPF inlines.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Windows.Documents;
using Models.Classification;
using Models.Selection;

namespace keyword_search_new.Selections
{
    public interface ISelectionConverter
    {
        List<Inline> GetSelectionText(ObservableCollection<ClassificationItemModel> classification, string name, string branchName);
    }
}
