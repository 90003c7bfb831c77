using System.Collections.Generic;

namespace GARRALIN.DataInsight.Database.Allatia
{
    /// <summary>The series selected in the browser, walked one by one by SearchNext.</summary>
    public interface ITimeSeriesCollection : IEnumerator<EViewsTimeSeries>
    {
    }
}
