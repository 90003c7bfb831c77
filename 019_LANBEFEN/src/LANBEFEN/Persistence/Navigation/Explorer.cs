using System;
using System.Collections;
using System.Diagnostics;
using System.Xml.Serialization;

namespace LANBEFEN.Persistence.Navigation
{
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.1432")]
    [Serializable()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class Explorer : ExplorerBase
    {
        private string m_geographyId;
        private bool m_keyIndicators;
        private ArrayList m_frequencies;
        private string m_source;
        private string m_bank;
        private ArrayList m_bankList;
        private string m_nodeId;
        private ExplorerType m_type;

        private void default_initialization()
        {
            m_geographyId = "";
            m_keyIndicators = false;
            m_frequencies = new ArrayList();
            m_source = "";
            m_bank = "";
            m_nodeId = "";
            m_type = ExplorerType.Unspecified;
            m_bankList = new ArrayList();
        }

        public Explorer()
            : base()
        {
            default_initialization();
        }

        public string geography
        {
            get
            {
                return m_geographyId;
            }
            set
            {
                m_geographyId = value;
            }
        }

        public string source
        {
            get
            {
                return m_source;
            }
            set
            {
                m_source = value;
            }
        }

        public bool keyIndicators
        {
            get
            {
                return m_keyIndicators;
            }
            set
            {
                m_keyIndicators = value;
            }
        }

        public ArrayList frequencies
        {
            get
            {
                return m_frequencies;
            }
            set
            {
                m_frequencies = value;
            }
        }

        public string bank
        {
            get
            {
                return m_bank;
            }
            set
            {
                m_bank = value;
            }
        }

        public ArrayList bankList
        {
            get
            {
                return m_bankList;
            }
            set
            {
                m_bankList = value;
            }
        }

        public string nodeId
        {
            get
            {
                return m_nodeId;
            }
            set
            {
                m_nodeId = value;
            }
        }

        public ExplorerType type
        {
            get
            {
                return m_type;
            }
            set
            {
                m_type = value;
            }
        }
    }
}
