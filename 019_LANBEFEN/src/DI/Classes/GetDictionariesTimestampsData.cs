namespace DI.Classes
{
	using System;
	using System.Diagnostics;
	using System.Xml.Serialization;
    using MisaTro.DataInsight.LocalStorage;

    using System.Collections.Generic;

	/// <remarks/>
	[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.832")]
	[System.SerializableAttribute()]
	[System.Diagnostics.DebuggerStepThroughAttribute()]
	[System.ComponentModel.DesignerCategoryAttribute("code")]
    public class GetDictionariesTimestampsData
    {
        // Fields:
        private List<MisaTro.DataInsight.LocalStorage.DictionaryTimestamp> m_Timestamps;

		public GetDictionariesTimestampsData()
        {
        }

		public List<DictionaryTimestamp> Timestamps
        {
            set
            {
                this.m_Timestamps = value;
            }
            get 
            {
                return this.m_Timestamps;
            }
        }
	}
}
