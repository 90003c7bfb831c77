/*
 * Serializable explorer setting that filters navigation by geography, source, frequency list, bank
 * list and series type. It also carries an explorer type and a few display and branch flags. Every
 * field has a public get/set property with no checks. Setters store the given reference, so a list
 * passed in stays shared with the caller. It inherits everything in Navigation through
 * ExplorerBase.
 */
using System;
using System.Xml.Serialization;
using System.Collections;

namespace LANBEFEN.Persistence.Navigation
{
	/// <summary>
    /// Explorer that filters by geography, source, frequencies and banks.
	/// </summary>
    [Serializable()] public class CountryExplorer : ExplorerBase
    {
        public CountryExplorer() : base() { default_initialization(); }

        /// <summary>
        /// Runs after the ExplorerBase constructor and assigns every field. Several values repeat
        /// the field initializers below: UseExplorerLabel, SeriesType, GIR, UseGIR and
        /// ExpandBranchSuccess. Changing a default means changing both places. Strings start empty
        /// rather than null, and both lists start empty.
        /// </summary>
        private void default_initialization()
        {
            m_geographyId = "";
            m_frequencies = new ArrayList();
            m_source = "";
            m_nodeId = "";
            // ExplorerType and SeriesTypeFilter are enums nested in ExplorerBase, reachable here
            // unqualified through inheritance.
            m_type = ExplorerType.Unspecified;
            m_bankList = new ArrayList();
            m_UseDefaultBankFilter = false;
            m_UseExplorerLabel = true;
            m_SeriesType = SeriesTypeFilter.Both;
            m_GIR = 1;
            m_UseGIR = true;
            m_ExpandBranchSuccess = true;
        }

        #region PROPERTIES
        private string m_geographyId;
        public string geography
        {
            get { return m_geographyId; }
            set { m_geographyId = value; }
        }

        private string m_source;
        public string source
        {
            get { return m_source; }
            set { m_source = value; }
        }

        private ArrayList m_frequencies;
        public System.Collections.ArrayList frequencies
        {
            get { return m_frequencies; }
            set { m_frequencies = value; }
        }

        private System.Collections.ArrayList m_bankList;
        public System.Collections.ArrayList bankList
        {
            get { return m_bankList; }
            set { m_bankList = value; }
        }

        private bool m_UseDefaultBankFilter;
        public bool UseDefaultBankFilter
        {
            get { return m_UseDefaultBankFilter; }
            set { m_UseDefaultBankFilter = value; }
        }

        private string m_nodeId;
        public string nodeId
        {
            get { return m_nodeId; }
            set { m_nodeId = value; }
        }


		/// <summary>
		/// This explorer type is separate from Navigation.typeFlag, which holds a DataGroupType.
		/// </summary>
		private ExplorerType m_type;
		public ExplorerType type
        {
            get { return m_type; }
            set { m_type = value; }
        }

        private bool m_UseExplorerLabel = true;
        public bool UseExplorerLabel
        {
            get { return m_UseExplorerLabel; }
            set { m_UseExplorerLabel = value; }
        }

        private SeriesTypeFilter m_SeriesType = SeriesTypeFilter.Both;
        public SeriesTypeFilter SeriesType
        {
            get { return m_SeriesType; }
            set { m_SeriesType = value; }
        }

        /// <summary>
        /// Starts at 1, with UseGIR true, both here and in default_initialization.
        /// </summary>
        private UInt64 m_GIR = 1;
        public UInt64 GIR
        {
            get { return m_GIR; }
            set { m_GIR = value; }
        }

        private bool m_UseGIR = true;
        public bool UseGIR
        {
            get { return m_UseGIR; }
            set { m_UseGIR = value; }
        }

        private bool m_ExpandBranchSuccess = true;
        public bool ExpandBranchSuccess
        {
            get { return m_ExpandBranchSuccess; }
            set { m_ExpandBranchSuccess = value; }
        }

        #endregion
    }
}
