/*
 * Exports timeseries models to EViews in three steps: convert them with the injected converter,
 * send the list with the service's LoadSeries, then react to the result. If the result carries an
 * exception, its message is published on the event aggregator. Otherwise the service is asked to
 * show the database.
 */
using System.Collections.Generic;
using GARRALIN.DataInsight.Database.Allatia.Contracts;
using Microsoft.Practices.Prism.Events;
using Models.Timeseries;
using Browser.Infrastructure;

namespace Magellan.EViews
{
    public class TimeSeriesToEViewsExporter : ITimeSeriesToEViewsExporter
    {
        private readonly IServiceGARRALINDatabaseAllatia _service;
        private readonly ITimeSeriesToEViewsConverter _converter;
        private readonly IEventAggregator _eventAggregator;

        public TimeSeriesToEViewsExporter(IServiceGARRALINDatabaseAllatia service, ITimeSeriesToEViewsConverter converter, IEventAggregator eventAggregator)
        {
            _service = service;
            _converter = converter;
            _eventAggregator = eventAggregator;
        }

        public void Export(IEnumerable<ITimeseriesModel> timeseries)
        {
            var timeSeriesDtos = _converter.Convert(timeseries);
            ImportToEViewsResult exportResult = _service.LoadSeries(timeSeriesDtos);

            // A null result ends the export quietly, with no event published and no database
            // shown.
            if (exportResult == null)
            {
                return;
            }

            // The database is shown only when the load reported no exception.
            if (exportResult.Exception != null)
            {
                _eventAggregator.GetEvent<ImportToEViewsProblemMessageEvent>().Publish(exportResult.Exception.Message);
            }
            else
            {
                _service.ShowDatabase();
            }
        }
    }
}
