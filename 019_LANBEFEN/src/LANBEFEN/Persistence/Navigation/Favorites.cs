using System;
using System.Diagnostics;
using System.Xml.Serialization;
using System.Collections;


namespace LANBEFEN.Persistence.Navigation {
    
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.1432")]
    [Serializable()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class FavoritesObject {
        
        /// <remarks/>
        public int Id;
        
        /// <remarks/>
        public string Name;
        
        /// <remarks/>
        public FavoritesObjectStatus Status;
        
        /// <remarks/>
        public bool ObjectChanged;
        
        
        /// <remarks/>
        public string XMLMetadata;
                     
        private void default_initialization()
        {
            Id = 0;
            Name = null;
            Status = FavoritesObjectStatus.Unspecified;
            ObjectChanged = false;
            XMLMetadata = null;
        }

        /// <remarks/>
        public FavoritesObject()
        {
            default_initialization();
        }
        
        /// <remarks/>
        public FavoritesObject(int id)
        {
            default_initialization();
            Id = id;
        }
        
        /// <remarks/>
        public FavoritesObject(int id, string name)
        {
            default_initialization();
            this.Id = id;
            this.Name = name;
        }
        
        /// <remarks/>
        public FavoritesObject(int id, string name, FavoritesObjectStatus status)
        {
            default_initialization();
            this.Id = id;
            this.Name = name;
            this.Status = status;
        }

        /// <remarks/>
        public virtual string type()
        {
            return "object";
        }
        
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.1432")]
    [Serializable()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class FavoritesSeries : FavoritesObject {

        private LANBEFEN.Timeseries.Timeseries m_series;

        private void default_initialization()
        {
            m_series = new LANBEFEN.Timeseries.Timeseries();
        }

        /// <remarks/>
        public FavoritesSeries() : base() {
            default_initialization();
        }
        
        /// <remarks/>
        public FavoritesSeries(int id) : base(id) {
            default_initialization();
        }
        
        /// <remarks/>
        public FavoritesSeries(int id, string name) : base(id, name) {
            default_initialization();
        }
        
        /// <remarks/>
        public FavoritesSeries(int id, string name, FavoritesObjectStatus status) : base(id, name, status) {
            default_initialization();
        }

        /// <remarks/>
        public override string type()
        {
            return "series";
        }

        public LANBEFEN.Timeseries.Timeseries Series {
            get {
                return m_series;
            }
            set {
                m_series = value;
            }
        }

    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.1432")]
    [Serializable()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class FavoritesTable : FavoritesObject {

        private string m_tablesetId;
        private string m_internalName;
        
        private string m_fullName;
        private string m_shortName;
               
        private void default_initialization()
        {
            m_tablesetId = null;
            m_internalName = null;            
            m_fullName = null;
            m_shortName = null;            
        }

        /// <remarks/>
        public FavoritesTable() : base() {
            default_initialization();
        }
        
        /// <remarks/>
        public FavoritesTable(int id) : base(id) {
            default_initialization();
        }
        
        /// <remarks/>
        public FavoritesTable(int id, string name) : base(id, name) {
            default_initialization();
        }
        
        /// <remarks/>
        public FavoritesTable(int id, string name, FavoritesObjectStatus status) : base(id, name, status) {
            default_initialization();
        }

        /// <remarks/>
        public override string type()
        {
            return "table";
        }        
                       
        /// <remarks/>
        public string TablesetId {
            get {
                return m_tablesetId;
            }
            set {
                m_tablesetId = value;
            }
        }
                
        /// <remarks/>
        public string InternalName {
            get {
                return m_internalName;
            }
            set {
                m_internalName = value;
            }
        }
        
        /// <remarks/>
        public string FullName {
            get {
                return m_fullName;
            }
            set {
                m_fullName = value;
            }
        }
        
        /// <remarks/>
        public string ShortName {
            get {
                return m_shortName;
            }
            set {
                m_shortName = value;
            }
        }
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.1432")]
    [Serializable()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class FavoritesGraph : FavoritesObject {

        private string m_fileName;
        
        private object m_chart;

        private void default_initialization()
        {
            m_fileName = null;
            m_chart = null;            
        }

        /// <remarks/>
        public FavoritesGraph() : base() {
            default_initialization();
        }
        
        /// <remarks/>
        public FavoritesGraph(int id) : base(id) {
            default_initialization();
        }
        
        /// <remarks/>
        public FavoritesGraph(int id, string name) : base(id, name) {
            default_initialization();
        }
        
        /// <remarks/>
        public FavoritesGraph(int id, string name, FavoritesObjectStatus status) : base(id, name, status) {
            default_initialization();
        }
        
        /// <remarks/>
        public FavoritesGraph(int id, string name, string filename) : base(id, name) {
            default_initialization();
            this.m_fileName = filename;
        }

        /// <remarks/>
        public override string type()
        {
            return "graph";
        }
        
        /// <remarks/>
        public string FileName {
            get {
                return this.m_fileName;
            }
            set {
                this.m_fileName = value;
            }
        }
        
        /// <remarks/>
        public object Chart {
            get {
                return this.m_chart;
            }
            set {
                this.m_chart = value;
            }
        }
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.1432")]
    [Serializable()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(FavoritesTable))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(FavoritesSeries))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(FavoritesGraph))]
    public class FavoritesDataset {
        
        private long m_internalId;
        
        private int m_id;
        
        private string m_name;
        
        private System.DateTime m_start;

        private System.DateTime m_end;
        
        private string m_billing;
        
        private ArrayList m_list;

        private FavoritesColumns m_historical;
        private FavoritesColumns m_forecast;

        private int m_DBCount;
        private bool m_ReachedLimit;

        private void default_initialization()
        {
            m_id = 0;
            m_name = null;
            m_list = new ArrayList();

            m_start = System.DateTime.MinValue;
            m_end = System.DateTime.MinValue;

            m_billing = null;
            
            m_historical = new FavoritesColumns();
            m_forecast = new FavoritesColumns();

            m_Limit = -1;
            m_DBCount = 0;
            m_ReachedLimit = false;
        }

        /// <remarks/>
        private int m_Limit = -1;

        /// <remarks/>
        public FavoritesDataset()
        {
            default_initialization();
        }
        
        /// <remarks/>
        public long InternalId {
            get {
                return this.m_internalId;
            }
            set {
                this.m_internalId = value;
            }
        }
        
        /// <remarks/>
        public int Id {
            get {
                return this.m_id;
            }
            set {
                this.m_id = value;
            }
        }
        
        /// <remarks/>
        public string Name {
            get {
                return this.m_name;
            }
            set {
                this.m_name = value;
            }
        }
        
        /// <remarks/>
        public int Limit {
            get {
                return this.m_Limit;
            }
            set {
                this.m_Limit = value;
            }
        }

        /// <remarks/>
        public int DBCount {
            get {
                return this.m_DBCount;
            }
            set {
                this.m_DBCount = value;
            }
        }

        /// <remarks/>
        public bool ReachedLimit
        {
            get
            {
                return this.m_ReachedLimit;
            }
            set
            {
                this.m_ReachedLimit = value;
            }
        }

        /// <remarks/>
        public System.Collections.ArrayList list {
            get {
                return this.m_list;
            }
            set {
                this.m_list = value;
            }
        }

        public System.DateTime StartDate
        {
            get
            {
                return this.m_start;
            }
            set
            {
                this.m_start = value;
            }
        }

        public System.DateTime EndDate
        {
            get
            {
                return this.m_end;
            }
            set
            {
                this.m_end = value;
            }
        }
        
        public string Billing
        {
            get
            {
                return this.m_billing;
            }
            set
            {
                this.m_billing = value;
            }
        }
        
        public FavoritesColumns Historical
        {
            get
            {
                return this.m_historical;
            }
            set
            {
                this.m_historical = value;
            }
        }
        
        public FavoritesColumns Forecast 
        {
            get
            {
                return this.m_forecast;
            }
            set
            {
                this.m_forecast = value;
            }
        }
    }


    /// <remarks/>
    [System.Serializable]
    public class FavoritesColumns
    {
        public enum SortOrder
        {
            Unspecified,
            Ascending,
            Descending
        }

        private ArrayList m_columns;
        private int m_sortcolumn = -1;
        private SortOrder m_order;

        private void default_initialization()
        {
            m_columns = new ArrayList();
            m_sortcolumn = -1;
            m_order = SortOrder.Unspecified;
        }

        /// <remarks/>
        public FavoritesColumns()
        {
            default_initialization();
        }

        public System.Collections.ArrayList Columns
        {
            get
            {
                return m_columns;
            }
            set
            {
                m_columns = value;
            }
        }

        public int SortColumn
        {
            get
            {
                return m_sortcolumn;
            }
            set
            {
                m_sortcolumn = value;
            }
        }

        public SortOrder Order
        {
            get
            {
                return m_order;
            }
            set
            {
                m_order = value;
            }
        }
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.1432")]
    [Serializable()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class SeriesDataset : FavoritesDataset
    {
        
        /// <remarks/>
        public string XmlIndexMetadata = "";

        /// <remarks/>
        public string XmlWorkbookSettings = "";

        public SeriesDataset() 
        {
            XmlIndexMetadata = "";
            XmlWorkbookSettings = "";
        }
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.1432")]
    [Serializable()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class TablesDataset : FavoritesDataset
    {
        
        /// <remarks/>
        public TablesDataset() {
        }
    }

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.1432")]
    [Serializable()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class GraphsDataset : FavoritesDataset 
    {
        /// <remarks/>
        public GraphsDataset() {

        }

    }
}
