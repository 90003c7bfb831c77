namespace LANBEFEN.BaseClasses
{
    /// <summary>
    /// Indicates that the implementing class contains a timeseries id field.
    /// </summary>
    public interface IHasTimeseriesId
    {
        /// <summary>
        /// Read-only; implementers expose the id but callers cannot replace it through this
        /// interface.
        /// </summary>
        LANBEFEN.Timeseries.TimeseriesIdentifier Identifier
        {
            get;
        }
    }
}
