/*
 * Lists the generic time series attribute names. Values follow declaration order starting from
 * zero, so reordering them changes the underlying numbers.
 */
namespace GARRALIN.DataInsight.Database.Allatia.Contracts
{
    public enum TimeSeriesAttribute
    {
        Name,
        Banks,
        Concept,
        Conversion,
        Distribution,
        EndDate,
        ExplorerLabel,
        Frequency,
        GeoLocation,
        Industry,
        KeyIndicator,
        LastUpdate,
        LongLabel,
        RealNominal,
        Scale,
        SeasonalAdjustment,
        SeriesType,
        ShortLabel,
        Source,
        StartDate,
        Unit
    }
}
