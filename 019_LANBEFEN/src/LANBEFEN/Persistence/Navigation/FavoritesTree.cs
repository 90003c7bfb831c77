/*
 * Holds a favorites tree as an integer Id, a Name and a root FavoritesNode, exposed through plain
 * get/set properties. A new instance starts with Id 0 and a null name and root, so Root must be
 * assigned before the tree is walked.
 */
using System;
using System.Xml.Serialization;

namespace LANBEFEN.Persistence.Navigation
{
    [Serializable]
    public class FavoritesTree
    {
        private int m_id;
        public int Id
        {
            get { return (m_id); }
            set { m_id = value; }
        }

        private string m_name;
        public string Name
        {
            get { return (m_name); }
            set { m_name = value; }
        }

        private FavoritesNode m_root;
        public FavoritesNode Root
        {
            get { return (m_root); }
            set { m_root = value; }
        }

        private void default_initialization()
        {
            m_id = 0;
            m_name = null;
            m_root = null;
        }

        public FavoritesTree()
        {
            default_initialization();
        }
    }
}
