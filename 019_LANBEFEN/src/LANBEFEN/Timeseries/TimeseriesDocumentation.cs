/*
 * Carries a series' text documentation, a description plus formula, memo, notes and three labels,
 * all starting as empty strings, and copies itself through ICloneable.
 */
using System;

namespace LANBEFEN.Timeseries
{
    [Serializable()]
    public class TimeseriesDocumentation : ICloneable
    {
        private string m_description;
        public string derivedFormula    = "";
        public string discontinueMemo   = "";
        public string notes             = "";
        public string shortLabel        = "";
        public string longLabel         = "";
        public string explorerLabel     = "";

        public TimeseriesDocumentation()
        {
            m_description = "";
        }

        public string description
        {
            get
            {
                return m_description;
            }
            set
            {
                m_description = value;
            }
        }

        /// <summary>
        /// Builds a new instance and copies each of the seven strings across; afterwards, assigning
        /// a field on either the copy or the original does not change the other.
        /// </summary>
        public object Clone()
        {
            TimeseriesDocumentation doc = new TimeseriesDocumentation();
            doc.derivedFormula = this.derivedFormula;
            doc.description = this.description;
            doc.discontinueMemo = this.discontinueMemo;
            doc.longLabel = this.longLabel;
            doc.notes = this.notes;
            doc.shortLabel = this.shortLabel;
            doc.explorerLabel = this.explorerLabel;
            return doc;
        }
    }
}
