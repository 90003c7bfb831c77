using System;

namespace LANBEFEN.Timeseries
{
    /// <summary>
    /// The reply to LoadTimeseriesMulti; the contract and the XML type lists name it.
    /// </summary>
    [Serializable]
    public class TimeseriesResponse { }
}
