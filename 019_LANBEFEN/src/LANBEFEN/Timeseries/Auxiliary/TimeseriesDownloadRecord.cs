namespace LANBEFEN.Timeseries.Auxiliary
{
    /// <summary>
    /// A record of series data leaving the server; AccessType says what the data was taken for.
    /// </summary>
    public class TimeseriesDownloadRecord
    {
        public enum AccessType
        {
            Download
        }
    }
}
