/*
 * Models a tree of project categories, each of which holds its children in a SortedList.
 * ProjectsCategoriesIterator flattens the tree into a pre-order list when it is constructed and
 * then enumerates that list. FindChildNode searches descendants depth-first by id.
 * ProjectsCategory.GetEnumerator returns the iterator, so foreach over a category visits that
 * category and all its descendants.
 */
using System.Collections;
using System.Collections.Generic;

namespace ZALVINOR.PressReleaseTables
{
    using System.Collections;
    using System;
    using System.Xml.Serialization;

    public class ProjectsCategoriesIterator : IEnumerator
    {
        IEnumerator treeIterator;

        public object Current
        {
            get
            {
                return treeIterator.Current;
            }
        }

        /// <summary>
        /// A snapshot filled once by the constructor. Categories added or removed afterwards are
        /// not seen until a new iterator is created.
        /// </summary>
        ArrayList flattenedTree = new ArrayList();

        public ProjectsCategoriesIterator(ProjectsCategory root)
        {
            FlattenTree(root);
            treeIterator = flattenedTree.GetEnumerator();
        }

        /// <summary>
        /// Builds the list in pre-order: each node comes before its children, and children follow
        /// their SortedList key order. For root A with children keyed 1 (B, which has child D) and
        /// 2 (C), the order is A, B, D, C. A null node adds nothing, so a null root gives an empty
        /// enumeration.
        /// </summary>
        private void FlattenTree(ProjectsCategory node)
        {
            if (node != null)
            {
                flattenedTree.Add(node);
                if (node.ChildNodes != null)
                {
                    foreach (ProjectsCategory child in node.ChildNodes.Values)
                    {
                        FlattenTree(child);
                    }
                }
            }
        }

        public virtual void Reset()
        {
            treeIterator.Reset();
        }


        public bool MoveNext()
        {
            return treeIterator.MoveNext();
        }
    }

    [Serializable()]
    public class ProjectsCategory
    {
        int id;
        string text;
        string productId;
        string projectId;

        SortedList m_ChildNodes = new SortedList();

        /// <summary>
        /// The parameters come in the order id, productId, text, projectId, which differs from the
        /// field order, so callers must pass productId second.
        /// </summary>
        public ProjectsCategory(int id, string productId, string text, string projectId)
        {
            this.id = id;
            this.text = text;
            this.productId = productId;
            this.projectId = projectId;
        }

        public IEnumerator GetEnumerator()
        {
            return new ProjectsCategoriesIterator(this);
        }

        /// <summary>
        /// Checks each direct child and then that child's subtree before moving to the next
        /// sibling. This category itself is never compared, and the result is null if no descendant
        /// has the id.
        /// </summary>
        public ProjectsCategory FindChildNode(int childId)
        {
            ProjectsCategory rs = null;
            if (m_ChildNodes != null)
            {
                foreach (ProjectsCategory child in m_ChildNodes.Values)
                {
                    if (child.id == childId)
                    {
                        rs = child;
                        break;
                    }
                    rs = child.FindChildNode(childId);
                    if (rs != null)
                    {
                        break; // we found it; stop looping and return it
                    }
                }
            }
            return rs;
        }

        public int Id
        {
            get { return this.id; }
            set { this.id = value; }
        }
        public string Text
        {
            get { return this.text; }
            set { this.text = value; }
        }

        public SortedList ChildNodes
        {
            get { return m_ChildNodes; }
            set { m_ChildNodes = value; }
        }

        /// <summary>
        /// These are the child categories.
        /// </summary>
        [XmlIgnore()]
        public Dictionary<int, ProjectsCategory> _wcf_ChildNodes
        {
            get
            {
                Dictionary<int, ProjectsCategory> result = new Dictionary<int, ProjectsCategory>();
                // Every SortedList key must be an int and every value a ProjectsCategory, or the
                // casts throw.
                foreach (int key in m_ChildNodes.Keys)
                {
                    result.Add(key, (ProjectsCategory)m_ChildNodes[key]);
                }
                return result;
            }
            set
            {
                m_ChildNodes = new SortedList();
                foreach (int key in value.Keys)
                {
                    m_ChildNodes.Add(key, value[key]);
                }
            }
        }

        public string ProductId
        {
            get { return productId; }
            set { productId = value; }
        }

        public string ProjectId
        {
            get { return projectId; }
            set { projectId = value; }
        }
    }
}
