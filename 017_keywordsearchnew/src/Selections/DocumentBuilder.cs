/*
 * Collects WPF inlines in one list. Callers fill it with text runs, bold runs, line breaks, tabs
 * and ": " separators, empty it with Reset between builds, and read the result from Inlines.
 */
using System.Collections.Generic;
using System.Windows.Documents;
using Models.Selection;

namespace keyword_search_new.Selections
{
    /// <summary>
    /// Builds the selection summary as WPF inlines: a path is written as its names joined by " / "
    /// after the leading indent.
    /// </summary>
    public class DocumentBuilder : IDocumentBuilder
    {
        public DocumentBuilder()
        {
            Inlines = new List<Inline>();
        }

        public List<Inline> Inlines { get; private set; }

        public void AddList(List<SelectedNode> path)
        {
            for (var i = 0; i < path.Count; i++)
            {
                // The separator goes in only from the third name on. Names A, B, C give the runs
                // A, B, " / ", C, so the first two names meet with nothing between them.
                if (i > 1)
                    Add(" / ");
                Add(path[i].Name);
            }
        }

        public void Reset()
        {
            Inlines.Clear();
        }

        public void Add(string txt)
        {
            Inlines.Add(new Run(txt));
        }

        public void Add(string txt, bool bold)
        {
            // The cast makes both branches an Inline, so the conditional compiles.
            Inlines.Add(bold ? (Inline)new Bold(new Run(txt)) : new Run(txt));
        }

        public void Add(SelectedNode node)
        {
            Add(node.Name, true);
        }

        public void NewLine()
        {
            Inlines.Add(new LineBreak());
        }

        public void Separator()
        {
            Add(": ");
        }

        public void Tab()
        {
            Add("\t");
        }
    }
}
