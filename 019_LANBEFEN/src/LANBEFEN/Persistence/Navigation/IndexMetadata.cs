using System;
using System.Diagnostics;
using System.Xml.Serialization;
using FrequencyCode = LANBEFEN.Timeseries.Utility.Frequency.FrequencyCode;

namespace LANBEFEN.Persistence.Navigation
{
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.1432")]
    [Serializable()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class IndexMetadata
    {
        /// <remarks/>
        public bool index;

        /// <remarks/>
        public FrequencyCode baseFrequency;

        /// <remarks/>
        public FrequencyCode targetFrequency;

        /// <remarks/>
        public DateTime baseDate = System.DateTime.MinValue;

        /// <remarks/>
        public string name = "";

        /// <remarks/>
        public string description = "";
    }
}
