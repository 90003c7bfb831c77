/*
 * Turns each timeseries model into one EViews transfer object. Identity, frequency, conversion and
 * distribution fields are copied into properties. Descriptive fields go into the object's
 * Attributes collection, keyed by the names of attribute enum members. Bank and source text lists
 * are split into arrays.
 */
using System.Collections.Generic;
using System.Linq;
using GARRALIN.DataInsight.Database.Allatia.Contracts;
using Models.Timeseries;

namespace Magellan.EViews
{
    public class TimeSeriesToEViewsConverter : ITimeSeriesToEViewsConverter
    {
        public IList<EViewsTimeSeriesDTO> Convert(IEnumerable<ITimeseriesModel> timeseries)
        {
            // ToList converts every model now, in input order, so the caller gets a finished list
            // and not a deferred query.
            return timeseries.Select(ts => Convert(ts)).ToList();
        }

        private EViewsTimeSeriesDTO Convert(ITimeseriesModel model)
        {
            // SeriesName becomes EViewsId, and the Name attribute below reuses that value.
            EViewsTimeSeriesDTO timeSeriesDTO = new EViewsTimeSeriesDTO
                                                    {
                                                        SeriesId = model.SeriesId,
                                                        SeriesMnemonic = model.SeriesMnemonic,
                                                        SeriesType = model.SeriesTypeCode,
                                                        EViewsId = model.SeriesName
                                                    };

            // Keys come from enum member ToString, so Last_Update is stored under the text
            // "Last_Update"; PkType is always the literal "series".
            timeSeriesDTO.Attributes.Add(EViewsTimeSeriesAttribute.PkType.ToString(), "series");
            timeSeriesDTO.Attributes.Add(EViewsTimeSeriesAttribute.Name.ToString(), timeSeriesDTO.EViewsId);
            if (model.BankNames != null)
            {
                // The split is on comma plus space, with empty pieces dropped, so "A, , B" gives
                // ["A", "B"]; null bank names leave SeriesBanks as the DTO set it.
                timeSeriesDTO.SeriesBanks = model.BankNames.Split(new[] { ", " }, System.StringSplitOptions.RemoveEmptyEntries);
            }

            timeSeriesDTO.FrequencyCode = model.FrequencyCode;
            // Start, End and Last_Update keys are added only when the model has that date, so an
            // absent date means an absent key and not a null value.
            if (model.StartDate != null)
            {
                timeSeriesDTO.Attributes.Add(EViewsTimeSeriesAttribute.Start.ToString(), model.StartDate.Value);
            }

            if (model.EndDate != null)
            {
                timeSeriesDTO.Attributes.Add(EViewsTimeSeriesAttribute.End.ToString(), model.EndDate.Value);
            }

            if (model.LastUpdate != null)
            {
                timeSeriesDTO.Attributes.Add(EViewsTimeSeriesAttribute.Last_Update.ToString(), model.LastUpdate.Value);
            }

            timeSeriesDTO.ConversionId = model.ConversionId;
            timeSeriesDTO.DistributionId = model.DistributionId;
            // Label and Scale come from the custom attribute enum; these text attributes are added
            // even when the model's value is null.
            timeSeriesDTO.Attributes.Add(EViewsTimeSeriesCustomAttribute.Label.ToString(), model.ExplorerLabel);
            timeSeriesDTO.Attributes.Add(EViewsTimeSeriesAttribute.DescriptionLine3.ToString(), model.LongLabel);
            timeSeriesDTO.Attributes.Add(EViewsTimeSeriesAttribute.DescriptionLine2.ToString(), model.ShortLabel);
            if (model.Source != null)
            {
                // Source text is split the same way as the bank names.
                timeSeriesDTO.Sources = model.Source.Split(new[] { ", " }, System.StringSplitOptions.RemoveEmptyEntries);
            }

            timeSeriesDTO.Attributes.Add(EViewsTimeSeriesAttribute.Units.ToString(), model.Unit);
            timeSeriesDTO.Attributes.Add(EViewsTimeSeriesCustomAttribute.Scale.ToString(), model.Scale);

            return timeSeriesDTO;
        }
    }
}
