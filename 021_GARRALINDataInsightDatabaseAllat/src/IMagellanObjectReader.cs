/*
 * Contract for reading series by refresh id, one at a time or in batches, within optional start
 * and end dates. Attributes, values and ids come back through out parameters alongside a
 * readValues flag, and a bool result.
 */
using GARRALIN.DataInsight.Database.Allatia.Magellan;
using System;
namespace GARRALIN.DataInsight.Database.Allatia
{
    public interface IMagellanObjectReader
    {
        bool GetOneSeries(SytanixSeriesIdForRefresh seriesId, DateTime? startDate, DateTime? endDate, out object attr, out object vals, out object ids, bool readValues);
        bool GetManySeries(SytanixSeriesIdForRefresh[] seriesIds, DateTime? startDate, DateTime? endDate, out object[] attr, out object[] vals, out object[] ids, bool readValues);
        bool GetImportedSeries(SytanixSeriesIdForRefresh[] seriesIds, DateTime? startDate, DateTime? endDate, out object[] attr, out object[] vals, out object[] ids, bool readValues);
    }
}
