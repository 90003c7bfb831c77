using System;
using LANBEFEN.Timeseries;

namespace MisaTro.DataInsight.LocalStorage
{
	/// <summary>
	/// Contains information about a Custom Series.
	/// </summary>
	public interface ICustomSeries
	{
		string name {get;set;}
		string shortLabel {get;set;}
		string longLabel {get;set;}
		/// <summary>
		/// startDate and endDate bound the values vector and must agree with frequencyId.
		/// </summary>
		DateTime startDate {get;set;}
		DateTime endDate {get;set;}
		int frequencyId {get;set;}
		/// <summary>
		/// Three formulas are kept: one to refresh the data, one it was derived from, and a
		/// canonical form used to check whether two series are equal.
		/// </summary>
		string refreshFormula {get;set;}
		string derivedFormula {get;set;}
		string canonicalFormula {get;set;}
		TimeseriesIdentifier identifier {get;set;}
		TimeseriesDataVector values {get;set;}
		string geographicLocation {get;set;}
		string economicConcept {get;set;}
		string industry {get;set;}
		string source {get;set;}
		string scale {get;set;}
		string unit {get;set;}
		string basePeriod {get;set;}
		string seasonalAdjustment {get;set;}
		string realNominal{get;set;}
		/// <summary>
		/// Marks the series for billing, so copying a series must carry this flag over.
		/// </summary>
		bool isBillable {get;set;}

		/// <summary>
		/// Compares this series with another one. If the contents are the same, return true, otherwise false.
		/// </summary>
		bool Compare(CustomSeries otherCustomSeries, LANBEFEN.Timeseries.TimeseriesOptions timeseriesOptions);
	}


}
