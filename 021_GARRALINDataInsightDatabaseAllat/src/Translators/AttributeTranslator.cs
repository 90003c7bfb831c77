/*
 * Builds the EViews attribute table for one series header as a 16-by-2 array of name/value rows.
 * Six rows are always written: last update, frequency, start, end, and the two conversion methods.
 * After them come up to seven optional rows, each present only when its source value exists. A
 * final row holds the series identity with an optional revision stamp. The frequency, conversion
 * and distribution values come from the static translators, and the revision format comes from
 * ISettings.
 */
using System;
using GARRALIN.DataInsight.Database.Allatia.Contracts;
using GARRALIN.DataInsight.Database.Allatia.Magellan;

namespace GARRALIN.DataInsight.Database.Allatia.Translators
{
    public class AttributeTranslator : IAttributeTranslator
    {
        private readonly ISettings _settings;

        public AttributeTranslator(ISettings settings)
        {
            _settings = settings;
        }

        public object[,] ToEViews(SytanixSeriesHeader objectInfo, DateTime? syncTime, DateTime? startDate, DateTime? endDate)
        {
            SytanixAttributes attrs = objectInfo.Attributes;

            // The array has 16 rows, but at most 14 are written (6 fixed, 7 optional, 1 identity).
            // The trailing rows keep a null name and value.
            object[,] result = new object[16, 2];

            // r is the next free row. Optional rows advance it only when written, so filled rows
            // stay packed with no gaps between them.
            int r = 0;

            result[r, 0] = EViewsTimeSeriesAttribute.Last_Update.ToString();
            result[r, 1] = attrs.LastUpdate;
            r++;

            result[r, 0] = EViewsTimeSeriesAttribute.Freq.ToString();
            result[r, 1] = FrequencyTranslator.ToEViews(attrs.Frequency);
            r++;

            result[r, 0] = EViewsTimeSeriesAttribute.Start.ToString();
            // An explicit startDate overrides the header's start date.
            if (!startDate.HasValue)
            {
                result[r, 1] = attrs.StartDate;
            }
            else
            {
                result[r, 1] = startDate.Value;
            }
            r++;

            result[r, 0] = EViewsTimeSeriesAttribute.End.ToString();
            if (!endDate.HasValue)
            {
                result[r, 1] = attrs.EndDate;
            }
            else
            {
                // Boxing a nullable that has a value stores the same DateTime that .Value would.
                result[r, 1] = endDate;
            }
            r++;

            result[r, 0] = EViewsTimeSeriesAttribute.Convert_HiLo.ToString();
            result[r, 1] = ConversionTranslator.ToEViewsHiLo(attrs.Conversion);
            r++;

            result[r, 0] = EViewsTimeSeriesAttribute.Convert_LoHi.ToString();
            result[r, 1] = DistributionTranslator.ToEViewsLoHi(attrs.Distribution);
            r++;

            // Blank labels are left out entirely rather than written as empty values.
            if (attrs.ShortLabel.IsNotBlank())
            {
                result[r, 0] = EViewsTimeSeriesAttribute.ShortLabel.ToString();
                result[r, 1] = attrs.ShortLabel;
                r++;
            }

            // A null list is skipped, while an empty list gives an empty string. ["X", "Y"] gives
            // "X; Y".
            if (attrs.SourceList != null)
            {
                result[r, 0] = EViewsTimeSeriesAttribute.Source.ToString();
                result[r, 1] = string.Join("; ", attrs.SourceList);
                r++;
            }

            if (attrs.Unit.IsNotBlank())
            {
                result[r, 0] = EViewsTimeSeriesAttribute.Units.ToString();
                result[r, 1] = attrs.Unit;
                r++;
            }

            if (attrs.Scale.IsNotBlank())
            {
                result[r, 0] = EViewsTimeSeriesCustomAttribute.ExplorerScale.ToString();
                result[r, 1] = attrs.Scale;
                r++;
            }

            if (attrs.LongLabel.IsNotBlank())
            {
                result[r, 0] = EViewsTimeSeriesAttribute.LongLabel.ToString();
                result[r, 1] = attrs.LongLabel;
                r++;
            }

            if (attrs.ExplorerLabel.IsNotBlank())
            {
                result[r, 0] = EViewsTimeSeriesCustomAttribute.ExplorerLabel.ToString();
                result[r, 1] = attrs.ExplorerLabel;
                r++;
            }

            if (attrs.BankList != null)
            {
                result[r, 0] = EViewsTimeSeriesCustomAttribute.Banks.ToString();
                result[r, 1] = string.Join("; ", attrs.BankList);
                r++;
            }

            result[r, 0] = EViewsTimeSeriesAttribute.GARRALIN_SPECIFIC.ToString();
            // The identity is always Mnemonic.Version.SeriesType with no bank. For example, "GDP",
            // "Q" and "S" give "GDP.Q.S". Unlike IdentityTranslator.ToEViews, the series type is
            // never dropped here.
            string val = objectInfo.SeriesId.Mnemonic + "." + objectInfo.SeriesId.Version + "." + objectInfo.SeriesId.SeriesType;
            if (syncTime.HasValue)
            {
                // The revision is formatted with the same RevisionFormat that
                // IdentityTranslator.ToSytanix parses after '#'.
                val += "#" + syncTime.Value.ToString(_settings.RevisionFormat);
            }
            result[r, 1] = val;
            r++;

            return result;
        }
    }
}
