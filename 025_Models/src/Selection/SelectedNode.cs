/*
 * Builds a display tree of selected nodes. A node is either a root made from a name alone, or a
 * copy of a ClassificationItemModel's text, check state, Some marker and child count taken at
 * construction. Children start empty and are filled by callers, and later changes to the source
 * item are not reflected.
 */
using System.Collections.Generic;
using System.Linq;
using Models.Classification;

namespace Models.Selection
{
    public class SelectedNode
    {
        /// <summary>
        /// Root form: MainNode is true and nothing is copied.
        /// </summary>
        public SelectedNode(string name)
        {
            MainNode = true;
            Name = name;
            Children = new List<SelectedNode>();
        }

        public SelectedNode(ClassificationItemModel classificationItem)
        {
            MainNode = false;
            _classificationItem = classificationItem;
            Name = _classificationItem.MenuText;
            IsChecked = _classificationItem.IsChecked;
            SomeChildrenSelected = _classificationItem.DescendantsChecked == ClassificationItemModel.EDescendantsChecked.Some;
            // Counts every entry of the item's Children, Collapsed ones included; a null Children,
            // as after BackupChildren, gives 0.
            ChildrenCount = _classificationItem.Children != null ? _classificationItem.Children.Count() : 0;
            Children = new List<SelectedNode>();
        }

        public bool HasChildren
        {
            get { return Children!=null && Children.Count > 0; }
        }

        public List<SelectedNode> LeafChildren
        {
            get
            {
                // Returns null rather than an empty list when every child has children of its own,
                // so callers must check for null.
                if (Children == null) return null;
                List<SelectedNode> leafs = new List<SelectedNode>();
                Children.ForEach(n =>
                {
                    if (!n.HasChildren)
                        leafs.Add(n);
                });
                return leafs.Count > 0 ? leafs : null;
            }
        }

        public List<SelectedNode> NotLeafChildren
        {
            get
            {
                // Mirror of LeafChildren: keeps only the children that have children, and also
                // returns null when there are none.
                if (Children == null) return null;
                List<SelectedNode> notleafs = new List<SelectedNode>();
                Children.ForEach(n =>
                {
                    if (n.HasChildren)
                        notleafs.Add(n);
                });
                return notleafs.Count > 0 ? notleafs : null;
            }
        }

        public List<SelectedNode> Children { get; set; }

        public bool MainNode { get; set; }

        public string Name { get; set; }

        /// <summary>
        /// InSelection, AllChildrenSelected, CurrentDepth and SelectedChildrenCount are never set
        /// here and keep their defaults until a caller sets them.
        /// </summary>
        public bool InSelection { get; set; }

        public bool IsChecked { get; set; }

        public bool AllChildrenSelected { get; set; }

        public bool SomeChildrenSelected { get; set; }

        public int ChildrenCount { get; set; }

        public int CurrentDepth;

        public int SelectedChildrenCount { get; set; }
        private ClassificationItemModel _classificationItem;

    }
}
