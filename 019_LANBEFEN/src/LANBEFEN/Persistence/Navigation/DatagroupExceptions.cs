/*
 * Serializable group of ClassificationNodeExceptions under an integer Id. It sits between
 * NodeExceptions, which holds these groups, and the per-classification node id lists. Clone copies
 * the whole subtree in depth.
 */
using System;
using System.Collections;
using System.Xml.Serialization;

namespace LANBEFEN.Persistence.Navigation
{

    /// <summary>
    /// XmlInclude tells XmlSerializer which type to expect in the untyped classifications
    /// ArrayList.
    /// </summary>
    [Serializable(), 
    XmlInclude(typeof(ClassificationNodeExceptions))]
    /// <summary>
    /// Holds a collection of exceptions related to datagroup classifications.
    /// </summary>
    public class DatagroupExceptions : ICloneable
    {
        public Int32 Id;
        public ArrayList classifications;
        void default_initialization()
        {
            Id = 0;
            classifications = new ArrayList();
        }
        #region PUBLIC METHODS
        public DatagroupExceptions() { default_initialization(); }
        public DatagroupExceptions(Int32 id) { default_initialization(); Id = id; }
        /// <summary>
        /// Null entries are dropped. If the list was nulled from outside, it is recreated before
        /// the add.
        /// </summary>
        public void AddClassification(ClassificationNodeExceptions exceptions)
        {
            if (exceptions != null)
            {
                if (classifications == null) classifications = new ArrayList();
                classifications.Add(exceptions);
            }
        }
        public void Clear()
        {
            if (classifications != null) classifications.Clear();
        }
        #endregion
#region ICloneable Members
        /// <summary>
        /// Clones each child, so the copy shares no ClassificationNodeExceptions with the original.
        /// Any entry of another type makes the foreach cast throw.
        /// </summary>
        public object Clone()
        {
            DatagroupExceptions newObj = new DatagroupExceptions(Id);
            if (classifications != null)
                foreach (ClassificationNodeExceptions exceptions in classifications) 
                    newObj.AddClassification((ClassificationNodeExceptions)exceptions.Clone());
            return newObj;
        }
        #endregion
    }//DatagroupExceptions
}//LANBEFEN.Persistence.Navigation
