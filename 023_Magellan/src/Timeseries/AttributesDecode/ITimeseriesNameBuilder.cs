/*
 * Builds a display name for a timeseries from a mnemonic preference and a tuning flag.
 */
using GARRALIN.DataInsight.Database.Allatia.Contracts;

namespace Magellan.Timeseries.AttributesDecode
{
    public interface ITimeseriesNameBuilder
    {
        string BuildSeriesName(LANBEFEN.Timeseries.Timeseries timeseries, MnemonicPreference mnemonicPreference, bool withAdditionalTuning);
    }
}
