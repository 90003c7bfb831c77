/*
 * Contract for assembling a list of WPF Inline elements from text, SelectedNode paths, line
 * breaks, separators and tabs, with Reset to start over.
 */
using System.Collections.Generic;
using System.Windows.Documents;
using keyword_search_new.Selections;
using Models.Selection;

namespace keyword_search_new.Selections
{
    public interface IDocumentBuilder
    {
        void AddList(List<SelectedNode> path);
        void Reset();
        void Add(string txt);
        void Add(string txt, bool bold);
        void Add(SelectedNode node);
        void NewLine();
        void Separator();
        void Tab();
        List<Inline> Inlines { get; }
    }
}
