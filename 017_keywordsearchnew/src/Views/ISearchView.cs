/*
 * Search view contract whose one extra member sets the view's RTF document from a list of inlines.
 */
using System.Collections.Generic;
using System.Windows.Documents;
using Browser.Infrastructure;

namespace keyword_search_new.Views
{
    public interface ISearchView : IView
    {
        void SetRtfDocument(List<Inline> inlines);
    }
}
