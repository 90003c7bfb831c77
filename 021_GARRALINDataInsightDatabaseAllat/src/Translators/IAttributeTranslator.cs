/*
 * Contract for turning a series header, an optional sync time and a date range into an attribute
 * name/value array.
 */
using GARRALIN.DataInsight.Database.Allatia.Magellan;
using System;

namespace GARRALIN.DataInsight.Database.Allatia.Translators
{
    public interface IAttributeTranslator
    {
        object[,] ToEViews(SytanixSeriesHeader objectInfo, DateTime? syncTime, DateTime? startDate, DateTime? endDate);
    }
}
