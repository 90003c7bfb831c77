using System;
using System.Diagnostics;
using System.Xml.Serialization;

namespace LANBEFEN.Application
{
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.1432")]
    [Serializable()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class Dictionary
    {

        private string[] m_Items;

        public string Name;

        private void default_initialization()
        {
            m_Items = null;            
        }


        /// <remarks/>
        public Dictionary()
        {
            default_initialization();
        }


        /// <remarks/>
        public string[] items
        {
            get
            {
                return this.m_Items;
            }
            set
            {
                this.m_Items = value;
            }
        }


        public int count()
        {
            int count = 0;

            if (this.items != null)
            {
                count = this.items.Length;
            }

            return count;
        }
    }
}
