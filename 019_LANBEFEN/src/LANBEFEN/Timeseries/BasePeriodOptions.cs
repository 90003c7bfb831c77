namespace LANBEFEN.Timeseries
{
    /// <summary>
    /// How a rebased series' base period is given (see TimeseriesAttributes.basePeriod).
    /// </summary>
    public enum BasePeriodOptions
    {
        LAST_PERIOD,
        YEAR,
        CORR_YEAR,
        RANGE
    }
}
