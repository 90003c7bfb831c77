/*
 * Describes one timeseries row: its id, its names and mnemonics in several variants, its
 * classification texts and codes, its dates, its flags and its data values. Most fields have a
 * matching flag in IColumnsVisibility.
 */
using GARRALIN.DataInsight.Database.Allatia.Contracts;
using Models.Timeseries.Attributes;

namespace Models.Timeseries
{
    public interface ITimeseriesModel
    {
        /// <summary>
        /// It is ulong, the same type as the ids in IResultsFilter.SeriesIds.
        /// </summary>
        ulong SeriesId { get; set; }
        string SeriesName { get; set; }
        /// <summary>
        /// Galtavex and Belrobex variants hold alternative names; UpdateSeriesName chooses among
        /// them by preference.
        /// </summary>
        string GaltavexSeriesName { get; set; }
        string BelrobexSeriesName { get; set; }
        /// <summary>
        /// The mnemonics come in the same three variants as the series names above.
        /// </summary>
        string SeriesMnemonic { get; set; }
        string GaltavexMnemonic { get; set; }
        string BelrobexMnemonic { get; set; }
        string SeriesTypeCode { get; set; }
        string BankNames { get; set; }
        string Concept { get; set; }
        string Conversion { get; set; }
        /// <summary>
        /// Several fields come as a display text plus a numeric or string code: Conversion,
        /// RealNominal, SeasonalAdjustment and Frequency.
        /// </summary>
        int ConversionId { get; set; }
        int DistributionId { get; set; }
        DateTimeAttribute EndDate { get; set; }
        string ExplorerLabel { get; set; }
        string Frequency { get; set; }
        string FrequencyCode { get; set; }
        string GeoLocation { get; set; }
        string Industry { get; set; }
        bool KeyIndicator { get; set; }
        LastUpdateAttribute LastUpdate { get; set; }
        string LongLabel { get; set; }
        string RealNominal { get; set; }
        int RealNominalCode { get; set; }
        string Scale { get; set; }
        string SeasonalAdjustment { get; set; }
        int SeasonalAdjustmentCode { get; set; }
        string SeriesType { get; set; }
        bool Discontinued { get; set; }
        string ShortLabel { get; set; }
        string Source { get; set; }
        DateTimeAttribute StartDate { get; set; }
        string Unit { get; set; }
        /// <summary>
        /// IsChecked and IsSelected are separate flags and can differ.
        /// </summary>
        bool IsChecked { get; set; }
        bool IsSelected { get; set; }
        /// <summary>
        /// HasValuesDownloaded is get-only, so callers cannot set it directly.
        /// </summary>
        double[] Values { get; set; }
        bool HasValuesDownloaded { get; }
        /// <summary>
        /// It takes the same MnemonicPreference type that IUserProfileModel exposes.
        /// </summary>
        void UpdateSeriesName(MnemonicPreference mnemonicPreference);
    }
}
