namespace GARRALIN.DataInsight.Database.Allatia
{
    /// <summary>Service settings class</summary>
    public class Settings : ISettings
    {
        /// <summary>Client program identifier</summary>
        public string Application { get { return "EViews"; } }

        /// <summary>Default service bank</summary>
        public string DefaultBank { get; set; }

        /// <summary>Default series type</summary>
        public string DefaultSeriesType { get { return "HIST"; } }

        /// <summary>Revision format</summary>
        public string RevisionFormat { get { return "yyyyMMddHHmmss"; } }
    }
}
