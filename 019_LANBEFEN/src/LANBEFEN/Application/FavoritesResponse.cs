using System;
using System.Diagnostics;
using System.Xml.Serialization;
using System.Collections;
using LANBEFEN.Persistence.Navigation;
namespace LANBEFEN.Application {
    
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.1432")]
    [Serializable()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(LANBEFEN.Persistence.Navigation.FavoritesDataset))]
    public class FavoritesResponse {
        
        /// <remarks/>
        public LANBEFEN.Persistence.Navigation.FavoritesTree tree;
        
        /// <remarks/>
        public LANBEFEN.Persistence.Navigation.FavoritesDataset dataset;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(typeof(LANBEFEN.Persistence.Navigation.SeriesDataset))]
        [System.Xml.Serialization.XmlElementAttribute(typeof(LANBEFEN.Persistence.Navigation.TablesDataset))]
        [System.Xml.Serialization.XmlElementAttribute(typeof(LANBEFEN.Persistence.Navigation.FavoritesDataset))]
        public System.Collections.ArrayList listOfDatasets;
        
        /// <remarks/>
        public string ErrorMessage = "";
    }
}
