/*
 * A DataGroup holds its classification ids and a list of PreSelections. Each PreSelections
 * gathers, for one classification id, PreSelection entries made of a node id and an
 * IncludeChildren flag. GetPreSelections picks out the PreSelections entry for a given
 * classification.
 */
namespace LANBEFEN.Persistence.Navigation
{
    using System;
    using System.Collections;

    [Serializable]
    public class DataGroup
    {
        /// <summary>
        /// DataGroups.GetClassifications reads these entries as int, so anything other than boxed
        /// ints here throws InvalidCastException there.
        /// </summary>
        public System.Collections.ArrayList classifications;
        public string description;
        public int id;
        public int initial;
        public bool KeyIndicator;
        public string name;
        public int order;
        /// <summary>
        /// Holds PreSelections objects; GetPreSelections casts each element to that type.
        /// </summary>
        public System.Collections.ArrayList preSelections;
        public int SearchLimit;
        public LANBEFEN.Persistence.Navigation.Navigation.DataGroupType Type = LANBEFEN.Persistence.Navigation.Navigation.DataGroupType.Unspecified;

        protected void default_initialization()
        {
            this.description = null;
            this.id = 0;
            this.initial = 0;
            this.name = null;
            this.order = 0;
            this.classifications = new System.Collections.ArrayList();
            this.Type = LANBEFEN.Persistence.Navigation.Navigation.DataGroupType.Unspecified;
            this.KeyIndicator = false;
            this.preSelections = new System.Collections.ArrayList();
            this.SearchLimit = 0;
        }

        public DataGroup()
        {
            this.default_initialization();
        }

        /// <summary>
        /// Returns the first PreSelections whose ClassificationID matches. It returns null when the
        /// list is null, empty or has no match, and when one id appears more than once, the later
        /// entries are never returned.
        /// </summary>
        public LANBEFEN.Persistence.Navigation.PreSelections GetPreSelections(int classificationId)
        {
            LANBEFEN.Persistence.Navigation.PreSelections selections = null;
            if ((this.preSelections == null) || (this.preSelections.Count <= 0))
            {
                return selections;
            }
            foreach (LANBEFEN.Persistence.Navigation.PreSelections selections2 in this.preSelections)
            {
                if (selections2.ClassificationID == classificationId)
                {
                    return selections2;
                }
            }
            return selections;
        }
    }

    [Serializable]
    public class PreSelection
    {
        public bool IncludeChildren;
        public string NodeID;

        public PreSelection()
        {
            this.NodeID = null;
            this.IncludeChildren = false;
        }

        public PreSelection(string id, bool include)
        {
            this.NodeID = id;
            this.IncludeChildren = include;
        }
    }

    [Serializable]
    public class PreSelections
    {
        public int ClassificationID;
        public System.Collections.ArrayList list;

        /// <summary>
        /// Both constructors give a non-null, empty list; this one sets ClassificationID to 0.
        /// </summary>
        public PreSelections()
        {
            this.ClassificationID = 0;
            this.list = new System.Collections.ArrayList();
        }

        public PreSelections(int classificationId)
        {
            this.ClassificationID = classificationId;
            this.list = new System.Collections.ArrayList();
        }
    }
}
