/*
 * Represents a timeseries that carries a formula string in its metadata; each constructor stores
 * the formula on a new or copied base series, and Clone copies the base series and reattaches the
 * same formula. FrequencyCode prefers the loaded data's interval, then the metadata's calculated
 * frequency.
 */
using System;
using LANBEFEN.Timeseries;
using LANBEFEN.Timeseries.Utility;

namespace LANBEFEN.Timeseries
{
	[Serializable]public class TimeseriesFormula : Timeseries,ICloneable
	{
        public readonly string ID;
		protected TimeseriesFormula():base()
		{
		}
		public TimeseriesFormula(TimeseriesFormula other):base(other)
		{

		}
		public TimeseriesFormula(string formula):base()
		{
			metadata.Formula=formula;
		}
        public TimeseriesFormula(Timeseries timeseries,string formula):base(timeseries)
        {
            metadata.Formula = formula;
        }
		public object Clone()
		{
            Timeseries ts = base.Clone() as Timeseries;
			TimeseriesFormula tsf= new TimeseriesFormula(ts,metadata.Formula);

			return (object)tsf;
		}
        public override Frequency.FrequencyCode FrequencyCode
        {
            get
            {
                if (metadata.loadOK)
                {
                    if (data.vector.interval != null)
                        return data.vector.interval.frequency.frequencyCode;
                }
                // Reached when the metadata did not load or the data vector has no interval; any
                // exception from the calculation yields UNSPECIFIED.
                try
                {
                    return metadata.CalculateFrequency;
                }
                catch
                {
                    return LANBEFEN.Timeseries.Utility.Frequency.FrequencyCode.UNSPECIFIED;
                }
            }
        }
    }
}
