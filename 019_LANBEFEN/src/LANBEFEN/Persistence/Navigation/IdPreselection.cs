using System;

namespace LANBEFEN.Persistence.Navigation
{
    /// <summary>
    /// FAVORITES Series Hierarchical structure members variable "preselections" hold lists of pairs (or single descendents)
    /// to identify which nodes in the hierarchy should be root members of the current selection set, ie the set which
    /// provisions the current query.
    /// </summary>
    [Serializable()]
    public class IdPreselection : ICloneable
    {
        public string id = "";             // Hierarchy node id to add to preselected list
        public bool IncludeChildren = false; // true to include children of the node identified by id in preselected list

        public IdPreselection() { }

        public IdPreselection(string sid, bool bIncludeChildren)
        {
            id = sid;
            IncludeChildren = bIncludeChildren;
        }

        /// <summary>
        /// This is a "value receiving" (as opposed to "reference receiving" or wierd implicit new code object creaton) clone method.
        /// </summary>
        /// <returns></returns>
        public object Clone()
        {
            // id is a string, so the clone and the original share the same immutable value, and
            // the copy cannot be affected by later changes to either.
            return ((object)new IdPreselection(id, IncludeChildren));
        }

    }
}
