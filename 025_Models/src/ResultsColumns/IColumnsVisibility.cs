/*
 * Exposes nineteen read-write flags, one per result column, each named after a column with a Col
 * suffix. Most match ITimeseriesModel properties by name; DistributionCol pairs with
 * DistributionId, and LongLabel, the mnemonics and Discontinued have no flag.
 */
namespace Models.ResultsColumns
{
    public interface IColumnsVisibility
    {
        bool SeriesTypeCol { get; set; }
        bool BankNamesCol { get; set; }
        bool ConceptCol { get; set; }
        bool ConversionCol { get; set; }
        bool DistributionCol { get; set; }
        bool EndDateCol { get; set; }
        bool ExplorerLabelCol { get; set; }
        bool FrequencyCol { get; set; }
        bool GeoLocationCol { get; set; }
        bool IndustryCol { get; set; }
        bool KeyIndicatorCol { get; set; }
        bool LastUpdateCol { get; set; }
        bool RealNominalCol { get; set; }
        bool ScaleCol { get; set; }
        bool SeasonalAdjustmentCol { get; set; }
        bool ShortLabelCol { get; set; }
        bool SourceCol { get; set; }
        bool StartDateCol { get; set; }
        bool UnitCol { get; set; }
    }
}
