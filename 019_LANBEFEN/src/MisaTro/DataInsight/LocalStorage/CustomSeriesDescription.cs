/*
 * Stores nine text descriptors of a user-defined series as public strings: location, concept,
 * industry, source, scale, unit, base period, seasonal adjustment and real/nominal. The default
 * constructor sets each to an empty string, and the copy constructor and Clone both produce an
 * instance holding the same nine values.
 */
using System;

namespace MisaTro.DataInsight.LocalStorage
{
	/// <summary>
	/// Description of the custom series
	/// </summary>
	[Serializable]
	public class CustomSeriesDescription: System.ICloneable
    {
        public string m_geographicLocation;
        public string m_economicConcept;
        public string m_industry;
        public string m_source;
        public string m_scale;
        public string m_unit;
        public string m_basePeriod;
        public string m_seasonalAdjustment;
        public string m_realNominal;
		
		public CustomSeriesDescription()
		{
            m_basePeriod = "";
			m_economicConcept = "";
			m_geographicLocation = "";
			m_industry = "";
            m_realNominal = "";
			m_scale = "";
			m_seasonalAdjustment = "";
			m_source = "";
			m_unit = "";
		}

        /// <summary>
        /// Reads every field of desc, so a null argument throws NullReferenceException. Sharing the
        /// string references is enough because strings are immutable.
        /// </summary>
        public CustomSeriesDescription(CustomSeriesDescription desc)
        {
            m_basePeriod = desc.m_basePeriod;
            m_economicConcept = desc.m_economicConcept;
            m_geographicLocation = desc.m_geographicLocation;
            m_industry = desc.m_industry;
            m_realNominal = desc.m_realNominal;
            m_scale = desc.m_scale;
            m_seasonalAdjustment = desc.m_seasonalAdjustment;
            m_source = desc.m_source;
            m_unit = desc.m_unit;
        }
        #region ICloneable Members

        /// <summary>
        /// Since every field is a string, this shallow copy gives the same result as the copy
        /// constructor.
        /// </summary>
        public object Clone()
        {
            return this.MemberwiseClone();
        }

        #endregion
    }
}
