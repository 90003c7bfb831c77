using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using Models.Timeseries;

namespace Models.ResultsFilter
{
    /// <summary>
    /// Filter used for getting visible timeseries from timeseries collection.
    /// </summary>
    public class ResultsFilter : IResultsFilter
    {
        /*
         * Default values need to be matching to method used for reseting to default
         * values.
         *
         * Make sure that ResetFilters and default values are matching each time when
         * filtering is changed.
         */
        private const bool DiscontinuedDefault = true;
        private const bool SADefault = false;
        private const bool NSADefault = false;
        private const bool RealDefault = false;
        private const bool NominalDefault = false;

        #region Members

        private bool _sa;
        private bool _nsa;
        private bool _real;
        private bool _nominal;
        private bool _discontinued;
        private bool _filtersChanged;

        #endregion

        #region INotifyPropertyChanged

        public event PropertyChangedEventHandler PropertyChanged;

        private void OnPropertyChanged(string propertyname)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyname));
            }
        }

        #endregion

        /// <summary>
        ///     Returns whether filter values are modified to not default.
        /// </summary>
        private bool FiltersDefaultValuesChanged()
        {
            // Must agree with the default constants above. It is true exactly when any flag
            // differs from its default.
            return !_discontinued || _nsa || _sa || _real || _nominal;
        }

        /// <summary>
        ///     Sets all filter values to default.
        /// </summary>
        public void ResetFilters()
        {
            // Each setter raises its own change and recomputes FiltersChanged, so FiltersChanged
            // ends up false after this reset.
            Discontinued = DiscontinuedDefault;
            NSA = NSADefault;
            SA = SADefault;
            Real = RealDefault;
            Nominal = NominalDefault;
        }

        /******* Properties *****************************************/

        #region Properties

        public bool SA
        {
            get { return _sa; }
            set
            {
                // An unchanged value returns early, so there is no notification and no recompute.
                if (_sa == value) return;
                _sa = value;
                OnPropertyChanged("SA");
                // Updated after the property's own notification, so listeners to FiltersChanged
                // already see the new flag.
                FiltersChanged = FiltersDefaultValuesChanged();
            }
        }

        public bool NSA
        {
            get { return _nsa; }
            set
            {
                if (_nsa == value) return;
                _nsa = value;
                OnPropertyChanged("NSA");
                FiltersChanged = FiltersDefaultValuesChanged();
            }
        }

        public bool Real
        {
            get { return _real; }
            set
            {
                if (_real == value) return;
                _real = value;
                OnPropertyChanged("Real");
                FiltersChanged = FiltersDefaultValuesChanged();
            }
        }

        public bool Nominal
        {
            get { return _nominal; }
            set
            {
                if (_nominal == value) return;
                _nominal = value;
                OnPropertyChanged("Nominal");
                FiltersChanged = FiltersDefaultValuesChanged();
            }
        }

        public bool Discontinued
        {
            get { return _discontinued; }
            set
            {
                if (_discontinued == value) return;
                _discontinued = value;
                OnPropertyChanged("Discontinued");
                FiltersChanged = FiltersDefaultValuesChanged();
            }
        }

        /// <summary>
        /// Meant to be driven by the flag setters. Assigning it directly is overwritten on the next
        /// flag change.
        /// </summary>
        public bool FiltersChanged
        {
            get
            {
                return _filtersChanged;
            }
            set
            {
                if (_filtersChanged == value) return;
                _filtersChanged = value;
                OnPropertyChanged("FiltersChanged");
            }
        }

        #endregion

        /// <summary>
        /// A null or empty set means ids do not restrict visibility.
        /// </summary>
        public SortedSet<ulong> SeriesIds { get; set; }

        /// <summary>
        ///     Clears the search in results.
        /// </summary>
        public void ResetSearchInResults()
        {
            // The set is cleared rather than replaced, so anyone holding this instance sees it
            // empty.
            if (SeriesIds != null) SeriesIds.Clear();
        }

        /// <summary>
        ///     Applies filtering on specified timeseries and decides if it is visible or not.
        /// </summary>
        public bool Visible(ITimeseriesModel ts)
        {
            // Flags in the same group combine with OR, and the groups combine with AND. For
            // example, SA plus Real admits only series that are both code 2 adjustment and code 1
            // real/nominal.
            bool hasSid = true;
            bool saAndIsSA = SA && IsSeasonallyAdjusted(ts);
            bool nsaAndIsNSA = NSA && IsNotSeasonallyAdjusted(ts);

            // With neither SA nor NSA on, seasonal adjustment does not restrict visibility.
            if (SA || NSA)
            {
                if (!saAndIsSA && !nsaAndIsNSA) return false;
            }

            bool realAndIsReal = Real && IsReal(ts);
            bool nominalAndIsNominal = Nominal && IsNominal(ts);

            // With neither Real nor Nominal on, this group does not restrict visibility either.
            if (Real || Nominal)
            {
                if(!realAndIsReal && !nominalAndIsNominal) return false;
            }

            // Discontinued true means discontinued series are shown. False hides them.
            if (!(Discontinued) && ts.Discontinued) return false;

            if (SeriesIds != null && SeriesIds.Count > 0)
            {
                // Applied last, so a listed id still cannot reveal a series the flags above
                // reject.
                hasSid = SeriesIds.Contains(ts.SeriesId);
            }

            return hasSid;
        }

        /// <summary>
        ///     Is specified timeseries seasonally adjusted.
        /// </summary>
        /// <param name="ts">Timeseries to check filter for.</param>
        /// <returns>Is specified timeseries seasonally adjusted.</returns>
        private static bool IsSeasonallyAdjusted(ITimeseriesModel ts)
        {
            // Codes 2 and 1 are distinct, so a series can match at most one of SA and NSA.
            return ts.SeasonalAdjustmentCode == 2;
        }

        /// <summary>
        /// Is specified timeseries not seasonally adjusted.
        /// </summary>
        /// <param name="ts">Timeseries to check filter for.</param>
        /// <returns>Is specified timeseries not seasonally adjusted.</returns>
        private static bool IsNotSeasonallyAdjusted(ITimeseriesModel ts)
        {
            return ts.SeasonalAdjustmentCode == 1;
        }

        /// <summary>
        ///     Is specified timeseries real.
        /// </summary>
        /// <param name="ts">Timeseries to check filter for.</param>
        /// <returns>Is specified timeseries real.</returns>
        private bool IsReal(ITimeseriesModel ts)
        {
            return ts.RealNominalCode == 1;
        }

        /// <summary>
        /// Is specified timeseries nominal.
        /// </summary>
        /// <param name="ts">Timeseries to check filter for.</param>
        /// <returns>Is specified timeseries nominal.</returns>
        private bool IsNominal(ITimeseriesModel ts)
        {
            // The same holds for real/nominal: codes 1 and 2 make Real and Nominal mutually
            // exclusive per series.
            return ts.RealNominalCode == 2;
        }

        /// <summary>
        /// Create new collection of visible series from provided collection.
        /// </summary>
        /// <param name="series">Super-set of all timeseries.</param>
        /// <returns>Collection of visible timeseries for provided results filter.</returns>
        public ObservableCollection<ITimeseriesModel> CreateSublistOfvisibleTimeseries(ObservableCollection<ITimeseriesModel> series)
        {
            // Builds a new collection in the input's order. The input collection is not changed.
            var visibleSeries = new ObservableCollection<ITimeseriesModel>();

            // Sublist of all visible timeseries for user's view filter and selections.
            var visibleTsModels = series.Where(Visible);
            visibleTsModels.ToList().ForEach(visibleSeries.Add);

            return visibleSeries;
        }
    }
}
