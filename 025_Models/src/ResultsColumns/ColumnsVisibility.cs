/*
 * Holds one show-or-hide flag per column of a timeseries grid, and every flag starts true. Each
 * property raises PropertyChanged under its own name only when its value actually changes, so
 * bound views update and repeated writes stay silent. No flag depends on another.
 */
using System.ComponentModel;

namespace Models.ResultsColumns
{
    /// <summary>
    ///     Exposes visibility of the timeseries data grid columns.
    /// </summary>
    public class ColumnsVisibility : IColumnsVisibility
    {
        #region Members

        /// <summary>
        /// Backing fields, one per Col property; their names drop the Col suffix, so for example
        /// _realNominal backs RealNominalCol.
        /// </summary>
        private bool _seriesType;
        private bool _bankNames;
        private bool _concept;
        private bool _conversion;
        private bool _distribution;
        private bool _endDate;
        private bool _explorerLabel;
        private bool _frequency;
        private bool _geoLocation;
        private bool _industry;
        private bool _keyIndicator;
        private bool _lastUpdate;
        private bool _realNominal;
        private bool _scale;
        private bool _seasonalAdjustment;
        private bool _shortLabel;
        private bool _source;
        private bool _startDate;
        private bool _unit;

        #endregion

        #region INotifyPropertyChanged

        public event PropertyChangedEventHandler PropertyChanged;

        #endregion

        /// <summary>
        /// Writes the fields directly, so no PropertyChanged fires while the object is built, and
        /// every column starts visible.
        /// </summary>
        public ColumnsVisibility()
        {
            _seriesType = true;
            _bankNames = true;
            _concept = true;
            _frequency = true;
            _endDate = true;
            _geoLocation = true;
            _industry = true;
            _lastUpdate = true;
            _realNominal = true;
            _seasonalAdjustment = true;
            _source = true;
            _startDate = true;
            _unit = true;
            _shortLabel = true;
            _scale = true;
            _keyIndicator = true;
            _conversion = true;
            _distribution = true;
            _explorerLabel = true;
        }

        /// <summary>
        /// Public, so outside code can raise PropertyChanged for any name; with no subscribers
        /// nothing happens.
        /// </summary>
        public void OnPropertyChanged(string propertyname)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyname));
            }
        }

        /******* Properties *****************************************/

        #region Properties

        public bool SeriesTypeCol
        {
            get { return _seriesType; }
            set
            {
                // A repeated value returns here, so SeriesTypeCol raises no event for it.
                if (_seriesType == value) return;
                _seriesType = value;
                OnPropertyChanged("SeriesTypeCol");
            }
        }

        /// <summary>
        /// Backed by _bankNames; the event string must match the property name, or listeners miss
        /// the change.
        /// </summary>
        public bool BankNamesCol
        {
            get { return _bankNames; }
            set
            {
                if (_bankNames == value) return;
                _bankNames = value;
                OnPropertyChanged("BankNamesCol");
            }
        }

        /// <summary>
        /// Backed by _concept; it raises ConceptCol only on a real change.
        /// </summary>
        public bool ConceptCol
        {
            get { return _concept; }
            set
            {
                if (_concept == value) return;
                _concept = value;
                OnPropertyChanged("ConceptCol");
            }
        }

        /// <summary>
        /// Backed by _conversion; the field is assigned before the event, so handlers read the new
        /// value.
        /// </summary>
        public bool ConversionCol
        {
            get { return _conversion; }
            set
            {
                if (_conversion == value) return;
                _conversion = value;
                OnPropertyChanged("ConversionCol");
            }
        }

        /// <summary>
        /// Backed by _distribution; writing true to a fresh object raises nothing, since the field
        /// already holds true.
        /// </summary>
        public bool DistributionCol
        {
            get { return _distribution; }
            set
            {
                if (_distribution == value) return;
                _distribution = value;
                OnPropertyChanged("DistributionCol");
            }
        }

        /// <summary>
        /// Backed by _endDate; renaming the property also requires changing the event string.
        /// </summary>
        public bool EndDateCol
        {
            get { return _endDate; }
            set
            {
                if (_endDate == value) return;
                _endDate = value;
                OnPropertyChanged("EndDateCol");
            }
        }

        /// <summary>
        /// Backed by _explorerLabel; the event carries this sender and the name ExplorerLabelCol.
        /// </summary>
        public bool ExplorerLabelCol
        {
            get { return _explorerLabel; }
            set
            {
                if (_explorerLabel == value) return;
                _explorerLabel = value;
                OnPropertyChanged("ExplorerLabelCol");
            }
        }

        /// <summary>
        /// Backed by _frequency; it is independent of the other column flags.
        /// </summary>
        public bool FrequencyCol
        {
            get { return _frequency; }
            set
            {
                if (_frequency == value) return;
                _frequency = value;
                OnPropertyChanged("FrequencyCol");
            }
        }

        /// <summary>
        /// Backed by _geoLocation; a same-value write is silent.
        /// </summary>
        public bool GeoLocationCol
        {
            get { return _geoLocation; }
            set
            {
                if (_geoLocation == value) return;
                _geoLocation = value;
                OnPropertyChanged("GeoLocationCol");
            }
        }

        /// <summary>
        /// Backed by _industry; it notifies only after the field changes.
        /// </summary>
        public bool IndustryCol
        {
            get { return _industry; }
            set
            {
                if (_industry == value) return;
                _industry = value;
                OnPropertyChanged("IndustryCol");
            }
        }

        /// <summary>
        /// Backed by _keyIndicator; the event name matches the property exactly.
        /// </summary>
        public bool KeyIndicatorCol
        {
            get { return _keyIndicator; }
            set
            {
                if (_keyIndicator == value) return;
                _keyIndicator = value;
                OnPropertyChanged("KeyIndicatorCol");
            }
        }

        /// <summary>
        /// Backed by _lastUpdate; writing true to a fresh object raises nothing.
        /// </summary>
        public bool LastUpdateCol
        {
            get { return _lastUpdate; }
            set
            {
                if (_lastUpdate == value) return;
                _lastUpdate = value;
                OnPropertyChanged("LastUpdateCol");
            }
        }

        /// <summary>
        /// Backed by _realNominal; a same-value write is silent.
        /// </summary>
        public bool RealNominalCol
        {
            get { return _realNominal; }
            set
            {
                if (_realNominal == value) return;
                _realNominal = value;
                OnPropertyChanged("RealNominalCol");
            }
        }

        /// <summary>
        /// Backed by _scale; it notifies only after the field changes.
        /// </summary>
        public bool ScaleCol
        {
            get { return _scale; }
            set
            {
                if (_scale == value) return;
                _scale = value;
                OnPropertyChanged("ScaleCol");
            }
        }

        /// <summary>
        /// Backed by _seasonalAdjustment; the event name must stay equal to the property name.
        /// </summary>
        public bool SeasonalAdjustmentCol
        {
            get { return _seasonalAdjustment; }
            set
            {
                if (_seasonalAdjustment == value) return;
                _seasonalAdjustment = value;
                OnPropertyChanged("SeasonalAdjustmentCol");
            }
        }

        /// <summary>
        /// Backed by _shortLabel; a same-value write is silent.
        /// </summary>
        public bool ShortLabelCol
        {
            get { return _shortLabel; }
            set
            {
                if (_shortLabel == value) return;
                _shortLabel = value;
                OnPropertyChanged("ShortLabelCol");
            }
        }

        /// <summary>
        /// Backed by _source; it notifies only after the field changes.
        /// </summary>
        public bool SourceCol
        {
            get { return _source; }
            set
            {
                if (_source == value) return;
                _source = value;
                OnPropertyChanged("SourceCol");
            }
        }

        /// <summary>
        /// Backed by _startDate; writing true to a fresh object raises nothing.
        /// </summary>
        public bool StartDateCol
        {
            get { return _startDate; }
            set
            {
                if (_startDate == value) return;
                _startDate = value;
                OnPropertyChanged("StartDateCol");
            }
        }

        /// <summary>
        /// Backed by _unit; it raises UnitCol only on a real change.
        /// </summary>
        public bool UnitCol
        {
            get { return _unit; }
            set
            {
                if (_unit == value) return;
                _unit = value;
                OnPropertyChanged("UnitCol");
            }
        }

        #endregion
    }
}
