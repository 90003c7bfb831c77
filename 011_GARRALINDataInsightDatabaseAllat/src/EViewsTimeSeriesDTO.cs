/*
 * Carries one time series across the service as a data contract. It holds the identifiers,
 * mnemonic, type, frequency, banks and sources, a name-to-value attribute map and the observation
 * values. The constructor creates empty Attributes and Values, while both string arrays start as
 * null.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace GARRALIN.DataInsight.Database.Allatia.Contracts
{
    [Serializable]
    [DataContract]
    public class EViewsTimeSeriesDTO
    {
        /// <summary>
        /// DataContractSerializer does not run this constructor, so a deserialized instance keeps
        /// null collections when the payload leaves them out.
        /// </summary>
        public EViewsTimeSeriesDTO()
        {
            Attributes = new Dictionary<string, object>();
            Values = new List<Double>();
        }

        [DataMember]
        public String EViewsId { get; set; }

        [DataMember]
        public UInt64 SeriesId { get; set; }

        [DataMember]
        public String SeriesMnemonic { get; set; }

        [DataMember]
        public String SeriesType { get; set; }

        [DataMember]
        public String[] SeriesBanks { get; set; }

        [DataMember]
        public String FrequencyCode { get; set; }

        [DataMember]
        public Int32 ConversionId { get; set; }

        [DataMember]
        public Int32 DistributionId { get; set; }

        [DataMember]
        public String[] Sources { get; set; }

        [DataMember]
        public Dictionary<String, Object> Attributes { get; set; }

        [DataMember]
        public List<Double> Values { get; set; }
    }
}
