/*
 * Turns a search response into an IResultsModel and packages series selections for a
 * search-within-results request. ResultsModelFactory copies the response's incomplete flag and
 * message, then converts each raw series through the ITimeseriesModelFactory resolved once in the
 * constructor, dropping any the factory rejects. SearchInResultsParameters keeps a keyword
 * together with the series IDs of the given models.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using Microsoft.Practices.Unity;
using LANBEFEN.Persistence.Search;
using LANBEFEN.Timeseries;
using Magellan.Timeseries;
using Models;
using Models.Timeseries;
using log4net;

namespace Magellan.Searching
{
    public class ResultsModelFactory : IResultsModelFactory
    {
        protected readonly IUnityContainer Container;
        protected readonly ITimeseriesModelFactory TSfactory;

        public ResultsModelFactory(IUnityContainer container)
        {
            Container = container;
            TSfactory = Container.Resolve<ITimeseriesModelFactory>();
        }

        public IResultsModel Create(SearchIndex sr)
        {
            // The model instance comes from the container, so its lifetime follows however
            // IResultsModel is registered there.
            IResultsModel model = Container.Resolve<IResultsModel>();
            model.Incomplete = sr.incomplete;
            model.Message = sr.message;
            model.Series = CreateObservableCollectionOfSeries(sr.series);
            return model;
        }

        protected ObservableCollection<ITimeseriesModel> CreateObservableCollectionOfSeries(TimeseriesCollection collection)
        {
            ObservableCollection<ITimeseriesModel> seriesCollection = new ObservableCollection<ITimeseriesModel>();

            // BuildFromObj returns null for objects that are not series types it handles or that
            // fail validation; the where clause drops those, so the collection can be shorter than
            // the input while keeping the input order.
            foreach (var tsmodel in from t in collection.series.Cast<Object>()
                                    select TSfactory.BuildFromObj(t) into tsmodel
                                    where tsmodel != null
                                    select tsmodel)
            {
                seriesCollection.Add(tsmodel);
            }
            return seriesCollection;
        }
    }

    public class SearchInResultsParameters : ISearchInResultsParameters
    {
        public System.Collections.ArrayList SeriesIDs { get; set; }

        public String Keyword { get; set; }

        public SearchInResultsParameters(IEnumerable<ITimeseriesModel> series, String keyword)
        {
            SeriesIDs = GetSeriesIds(series);
            Keyword = keyword;
        }

        /// <summary>
        /// Copies each model's SeriesId into an untyped ArrayList in enumeration order; a null
        /// sequence makes ToList throw ArgumentNullException.
        /// </summary>
        protected System.Collections.ArrayList GetSeriesIds(IEnumerable<ITimeseriesModel> _series)
        {
            System.Collections.ArrayList arraylist = new System.Collections.ArrayList();

            _series.ToList().ForEach(s => {  arraylist.Add(s.SeriesId); });
            return arraylist;
        }
    }
}
