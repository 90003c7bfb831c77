/*
 * Serializable list of node id strings tagged with an integer Id. Callers add ids through
 * AddNodeId, empty the list with Clear, and copy the whole object with Clone.
 */
using System;
using System.Collections;
namespace LANBEFEN.Persistence.Navigation
{
    /// <summary>
    /// List of classification node exceptions.
    /// </summary>
    [Serializable()] public class ClassificationNodeExceptions : ICloneable
    {
        public Int32 Id;
        public ArrayList List;
        void default_initialization()
        {
            Id = 0;
            List = new ArrayList();
        }
        #region PUBLIC METHODS
        public ClassificationNodeExceptions() { default_initialization(); }
        public ClassificationNodeExceptions(Int32 id) { default_initialization(); Id = id; }
        /// <summary>
        /// Null ids are dropped without an error. If List was set to null from outside, it is
        /// recreated before the add.
        /// </summary>
        public void AddNodeId(string nodeid)
        {
            if (nodeid != null)
            {
                if (List == null) List = new ArrayList();
                List.Add(nodeid);
            }
        }
        public void Clear()
        {
            if (List != null) List.Clear();
        }
        #endregion
#region ICloneable Members
        /// <summary>
        /// Builds a new instance with the same Id and a separate ArrayList holding the same id
        /// strings. The foreach casts every entry to string, so a non-string placed directly into
        /// the public List makes this throw. A null List yields an empty list in the copy.
        /// </summary>
        public object Clone()
        {
            ClassificationNodeExceptions newObj = new ClassificationNodeExceptions(Id);
            if (List != null)
                foreach (string nodeid in List) 
                    newObj.AddNodeId(nodeid);
            return newObj;
        }
        #endregion
    }//ClassificationNodeExceptions
}//LANBEFEN.Persistence.Navigation
