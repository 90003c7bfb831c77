namespace Magellan.Timeseries.AttributesDecode
{
    /// <summary>
    /// The attribute decoder's contract; like its implementation it has no members yet.
    /// </summary>
    public interface ITimeseriesAttributeDecoder
    {
    }
}
