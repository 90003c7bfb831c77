namespace DI.Classes
{
	using System;
	using System.Diagnostics;
	using System.Xml.Serialization;

    using System.Collections.Generic;

	/// <remarks/>
	[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.832")]
	[System.SerializableAttribute()]
	[System.Diagnostics.DebuggerStepThroughAttribute()]
	[System.ComponentModel.DesignerCategoryAttribute("code")]
    public class DictionaryUpdateData
    {
        private List<List<string>> m_Contents;
        private DateTime m_ActualTimestamp;

		public DictionaryUpdateData()
        {
        }

        public List<List<string>> Contents
        {
            get
            {
                return this.m_Contents;
            }
            set
            {
                this.m_Contents = value;
            }
        }

        public DateTime ActualTimestamp 
        {
            get 
            {
                return this.m_ActualTimestamp;
            }
            set 
            {
                this.m_ActualTimestamp = value;
            }
        }
	}
}
