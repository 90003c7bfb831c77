/*
 * Deep-copies a category node: the scalar fields are copied one by one, then each child that is
 * itself a CategoryNode is cloned recursively and attached through addChild.
 */
namespace LANBEFEN.Persistence.Navigation
{
    using System;

    [Serializable]
    public class CategoryNode : ClassificationNode, ICloneable, IClassificationNodeForBuildClassification, IClassificationNode
    {
        public object Clone()
        {
            CategoryNode node = new CategoryNode();
            node.Name = this.Name;
            node.Description = this.Description;
            node.ID = this.ID;
            node.add_col1 = this.add_col1;
            node.add_col2 = this.add_col2;
            node.add_col3 = this.add_col3;
            node.visible = this.visible;
            node.selected = this.selected;
            node.Order = this.Order;
            node.MemDb_Id = this.MemDb_Id;
            node.DS2KCode = this.DS2KCode;
            if (this.children != null)
            {
                foreach (ClassificationNode node2 in this.children)
                {
                    // Children of any other ClassificationNode type are left out of the copy, so a
                    // clone can have fewer children than the original.
                    if (node2 is CategoryNode)
                    {
                        node.addChild((CategoryNode) ((CategoryNode) node2).Clone());
                    }
                }
            }
            return node;
        }
    }
}
