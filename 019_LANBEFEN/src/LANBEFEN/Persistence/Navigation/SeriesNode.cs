using System;
using LANBEFEN.Timeseries;
using System.Xml.Serialization;

namespace LANBEFEN.Persistence.Navigation
{
    /// <summary>
    /// A terminal node consists of a name, value and a timeseries (which may be empty).
    /// </summary>
    [Serializable()]
    public class SeriesNode : ClassificationNode, IClassificationSeriesNodeForBuildClassification
    {
        /// <summary>
        /// Never null after construction unless a caller assigns null through series.
        /// </summary>
        LANBEFEN.Timeseries.Timeseries m_ts;
        /// <summary>
        /// Each node starts with its own empty timeseries so series is usable without a null check.
        /// </summary>
        private void default_initialization()
        {
            m_ts = new LANBEFEN.Timeseries.Timeseries();
        }
        public SeriesNode()
        {
            default_initialization();
        }
        /// <summary>
        /// The setter replaces the held series; no copy is made here.
        /// </summary>
        public LANBEFEN.Timeseries.Timeseries series
        {
            get
            {
                return m_ts;
            }
            set
            {
                m_ts = value;
            }
        }
    }
}
