/*
 * Turns the checked items of one classification tree into WPF inlines that summarise the selection
 * as lines of text. An ISelectionsCollector first reduces the items to a tree of SelectedNode. A
 * recursive walk then writes one line per selected branch through an IDocumentBuilder, carrying
 * the ancestor path so each line shows where it sits. Long leaf lists are cut to their first three
 * names plus a count.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows.Documents;
using Models.Classification;
using Models.Selection;

namespace keyword_search_new.Selections
{
    public class SelectionToRTFConverter : ISelectionConverter
    {
        private readonly ISelectionsCollector _selectionsCollector;
        private IDocumentBuilder _docBuilder;

        private List<SelectedNode> _selections;
        private List<Inline> _paragraphs;

        private string _branchName;


        public SelectionToRTFConverter(ISelectionsCollector selectionsCollector, IDocumentBuilder documentBuilder )
        {
            _selections = new List<SelectedNode>();
            _docBuilder = documentBuilder;
            _selectionsCollector = selectionsCollector;
        }

        /// <summary>
        /// Each call starts a new DocumentBuilder, so inlines from an earlier call are not carried
        /// into this one; when the collector returns null, the builder's Inlines are returned with
        /// nothing added.
        /// </summary>
        public List<Inline> GetSelectionText(ObservableCollection<ClassificationItemModel> classificationItems, string name, string branchName)
        {
            _docBuilder = new DocumentBuilder(); 
            _branchName = branchName;
            SelectedNode mainNode = _selectionsCollector.CollectSelections(classificationItems, name);
            if (mainNode != null)
            {
                AddMainNode(mainNode);
                _docBuilder.NewLine();
            }

            return _docBuilder.Inlines;
        }

        private void AddMainNode(SelectedNode node)
        {
            _docBuilder.Add(node.Name, true);
            _docBuilder.NewLine();
            // Each top-level child starts its own path list holding a single " " node, so ToText
            // may append to it without touching a sibling's path.
            if (node.Children != null)
                node.Children.ForEach(x => ToText(x, new List<SelectedNode>() {new SelectedNode(" ")}));
        }


        private void ToText(SelectedNode node, List<SelectedNode> path)
        {
            // A fully selected node is written as path, separator and "all <branch> from <node>",
            // without adding the node itself to the path.
            if (node.AllChildrenSelected)
            {
                _docBuilder.AddList(path);
                _docBuilder.Separator();
                _docBuilder.Add("all " + _branchName + " from ",false);
                _docBuilder.Add(node);
                _docBuilder.NewLine();
                return;
            }
            if (!node.HasChildren)
            {
                path.Add(node);
                _docBuilder.AddList(path);
                _docBuilder.NewLine();
                return;
            }
            List<SelectedNode> children = node.LeafChildren; 
            // Once LeafChildren is non-null this branch returns, so only a node whose LeafChildren
            // is null reaches the NotLeafChildren walk below.
            if (node.LeafChildren != null)
            {
                // More than eight leaves are shortened: with ten leaves A to J the line ends with
                // "A, B, C" then ".. (10 elements)"; with exactly eight, all names are listed.
                if (children.Count > 8)
                {
                    string text = ListToEmbracedCommaString(children.Take(3));
                    path.Add(node);
                    _docBuilder.AddList(path);
                    _docBuilder.Separator();
                    _docBuilder.Add(text, true);
                    _docBuilder.Add(".. (" + children.Count + " elements)", true);
                    _docBuilder.NewLine();
                    return;
                }
                else
                {
                    string text = ListToEmbracedCommaString(children);
                    path.Add(node);
                    _docBuilder.AddList(path);
                    _docBuilder.Separator();
                    _docBuilder.Add(text, true);
                    _docBuilder.NewLine();
                    return;
                }
            }

            
            List<SelectedNode> nextLevel = node.NotLeafChildren;
            if (nextLevel != null)
            {
                
                // Each sibling at the next level gets its own copy, so the leaf branch above adds
                // to a list of its own.
                var copy = DuplicateOf(path);
                copy.Add(node);
                nextLevel.ForEach(x => ToText(x, DuplicateOf(copy)));
            }
        }

        private List<SelectedNode> DuplicateOf(List<SelectedNode> list)
        {
            return new List<SelectedNode>(list);
        }

        private string ListToEmbracedCommaString(IEnumerable<SelectedNode> nodes)
        {
            // Joins the node names with ", "; an empty sequence yields an empty string.
            string[] array = Array.ConvertAll(nodes.ToArray(), i => i.Name);
            string text = String.Join(", ", array);
            return text;
        }

    }
}
