/*
 * Profile settings in typed form: column display order and visible columns as TimeSeriesAttribute
 * values.
 */
using System.Collections.Generic;
using GARRALIN.DataInsight.Database.Allatia.Contracts;

namespace GARRALIN.DataInsight.Database.Allatia.Configuration
{
    public class ProfileConfigSection
    {
        public IList<TimeSeriesAttribute> ColumnsOrder { get; set; }
        public IList<TimeSeriesAttribute> VisibleColumns { get; set; }
    }
}
