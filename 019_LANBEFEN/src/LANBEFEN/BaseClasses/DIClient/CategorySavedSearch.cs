using System;
using System.Collections.Generic;
using LANBEFEN.Persistence.Navigation;

namespace LANBEFEN.BaseClasses.DIClient
{
    /// <summary>
    /// Class describes one particular node of the category tree classification in searchClassificationPage. 
    /// one can change additional options({@link LANBEFEN.BaseClasses.DIClient.AdvancedOptions}) or selection({@link LANBEFEN.Persistence.Navigation.Navigation Selection}) for it.
    /// </summary>
    public class CategorySavedSearch
    {
        /// <summary>
        /// Type of this node {@link LANBEFEN.Timeseries.ClientAPI.OpenClassification#SRDCNodes OpenClassification}
        /// </summary>
        public ulong OpenClassification;
        /// <summary>
        /// Selection for this node. If one has sub-tree, selection corresponds to selected items in this sub-tree
        /// </summary>
        public Navigation Selection;
        /// <summary>
        /// advanced option for selection {@link LANBEFEN.BaseClasses.DIClient.AdvancedOptions Advanced Option}
        /// </summary>
        public AdvancedOptions AdvancedSelection;
        
        /// <summary>
        /// Path in string representation: each item of the path is identifier of particular node in the tree
        /// If path points to leaf node, one has to expand it.
        /// </summary>
        public List<string> ExpandedNodes;

        /// <summary>
        /// Name, UserSearch and DatagroupID read and write through this object, so assigning null
        /// to ID makes those properties throw.
        /// </summary>
        private CategorySavedSearchID m_ID;
        /// <summary>
        /// Creates new instance
        /// </summary>
        public CategorySavedSearch()
        {
            m_ID = new CategorySavedSearchID();
            // Selection starts as null, while the advanced options and the expanded path start as
            // empty objects.
            Init();
        }

        public CategorySavedSearchID ID
        {
            get { return m_ID; }
            set { m_ID = value; }
        }


        public string Name
        {
            get { return m_ID.Name; }
            set { m_ID.Name = value; }
        }

      

        public bool UserSearch
        {
            get { return m_ID.UserSearch; }
            set { m_ID.UserSearch = value; }
        }

      

        public Int32 DatagroupID
        {
            get { return m_ID.DatagroupID; }
            set { m_ID.DatagroupID = value; }
        }

        private void Init()
        {
            OpenClassification = 0;
            Selection = null;
            AdvancedSelection = new AdvancedOptions();
            ExpandedNodes = new List<string>();
        }

        /// <summary>
        /// Resets the search content and DatagroupID but keeps Name and UserSearch, so the search
        /// stays identified after clearing.
        /// </summary>
        public void Clear()
        {
            DatagroupID = 0;
            OpenClassification = 0;
            Selection = null;
            // Fresh instances, so lists or options held elsewhere from before the clear are not
            // changed by later edits.
            AdvancedSelection = new AdvancedOptions();
            ExpandedNodes = new List<string>();
        }
    }


    /// <summary>
    /// each node of category tree originaly contains some(or nothing) additional options for displaying or searching items. 
    /// These options are described in this class.
    /// </summary>
    public class AdvancedOptions
    {
         /// <summary>
         /// keyword for searching nodes
         /// </summary>
         public string Keyword;
         /// <summary>
         /// "Contains" option for keyword
         /// </summary>
         public Boolean bContains;
         /// <summary>
         /// "Synonyms" option for keyword
         /// </summary>
         public Boolean bSynonym;

         /// <summary>
         /// "Fuzzy" option for keyword
         /// </summary>
         public Boolean bFuzzy;

         /// <summary>
         /// "Stem" option for keyword
         /// </summary>
         public Boolean bStem;

         /// <summary>
         /// mask for searching series(names, mnemonics, option codes) in all categories
         /// </summary>
         public string Mask;

         /// <summary>
         /// "GALTAVEX" option for series. (Company filter)
         /// </summary>
         public Boolean bGALTAVEX;

         /// <summary>
         /// "BELROBEX" option for series. (Company filter)
         /// </summary>
         public Boolean bBELROBEX;

         /// <summary>
         /// "starts between" first date in filter
         /// </summary>
         public DateTime StartBetween;

         /// <summary>
         /// "starts between" filter option.
         /// </summary>
         public Boolean bStartBetween;

         /// <summary>
         /// "end between" first date in filter
         /// </summary>
         public DateTime EndBetween;

         /// <summary>
         /// "end between" filter option.
         /// </summary>
         public Boolean bEndBetween;

         /// <summary>
         /// "last update after" first date in filter
         /// </summary>
         public DateTime StartUpdate;

         /// <summary>
         /// "last update after" filter option.
         /// </summary>
         public Boolean bStartUpdate;

         /// <summary>
         /// "last update before" first date in filter
         /// </summary>
         public DateTime EndUpdate;

         /// <summary>
         /// "last update before" filter option.
         /// </summary>
         public Boolean bEndUpdate;

        /// <summary>
        /// The date fields are not set here and keep DateTime.MinValue, so their b-flags decide
        /// whether each date filter applies.
        /// </summary>
        private void DafaultInitialization()
        {
            Keyword = "";
            bContains = false;
            bSynonym = false;
            bFuzzy = false;
            bStem = false;
            Mask = "";
            bGALTAVEX = false;
            bBELROBEX = false;
            bStartBetween = false;
            bEndBetween = false;
            bStartUpdate = false;
            bEndUpdate = false;
        }
    }
}
