/*
 * Describes one time series in the results: identifiers, labels, classification codes, date
 * attributes and, optionally, its downloaded values. Most members are plain auto-properties; only
 * SeriesName, IsChecked and IsSelected raise PropertyChanged, and each does so only when its value
 * actually changes. UpdateSeriesName copies one of two stored name-and-mnemonic pairs into
 * SeriesName and SeriesMnemonic, so those pairs must be filled before it is called.
 */
using System.ComponentModel;
using GARRALIN.DataInsight.Database.Allatia.Contracts;
using Models.Timeseries.Attributes;

namespace Models.Timeseries
{
    public class TimeseriesModel : ITimeseriesModel, INotifyPropertyChanged
    {
        string _seriesName;
        bool _checked;
        bool _selected;

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Called only from setters that first compare the old and new values.
        /// </summary>
        private void OnPropertyChanged(string propertyname)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyname));
            }
        }
        
        public ulong SeriesId { get; set; }

        public string SeriesName
        {
            get
            {
                return _seriesName;
            }
            set
            {
                if (_seriesName == value)
                {
                    return;
                }

                _seriesName = value;
                OnPropertyChanged("SeriesName");
            }
        }

        /// <summary>
        /// Source of SeriesName when UpdateSeriesName receives Auto; GaltavexMnemonic plays the
        /// same role for SeriesMnemonic.
        /// </summary>
        public string GaltavexSeriesName { get; set; }
        
        /// <summary>
        /// Used by UpdateSeriesName for every preference other than Auto, together with
        /// BelrobexMnemonic.
        /// </summary>
        public string BelrobexSeriesName { get; set; }
        
        public string SeriesMnemonic { get; set; }
        
        public string GaltavexMnemonic { get; set; }
        
        public string BelrobexMnemonic { get; set; }
        
        public string SeriesTypeCode { get; set; }
        
        public string BankNames { get; set; }
        
        public string Concept { get; set; }
        
        public string Conversion { get; set; }
        
        public int ConversionId { get; set; }
        
        public int DistributionId { get; set; }
        
        public DateTimeAttribute EndDate { get; set; }
        
        public string ExplorerLabel { get; set; }
        
        public string Frequency { get; set; }
        
        public string FrequencyCode { get; set; }
        
        public string GeoLocation { get; set; }
        
        public string Industry { get; set; }
        
        public bool KeyIndicator { get; set; }
        
        public LastUpdateAttribute LastUpdate { get; set; }
        
        public string LongLabel { get; set; }

        public string RealNominal { get; set; }
        
        public int RealNominalCode { get; set; }
        
        public string Scale { get; set; }

        public string SeasonalAdjustment { get; set; }

        public int SeasonalAdjustmentCode { get; set; }

        public string SeriesType { get; set; }
        
        public bool Discontinued { get; set; }

        public string ShortLabel { get; set; }
        
        public string Source { get; set; }
        
        public DateTimeAttribute StartDate { get; set; }
        
        public string Unit { get; set; }

        /// <summary>
        /// Kept separate from IsSelected. ResultsModel.ClearSelection resets both, but its
        /// CheckedSeries reads only IsSelected.
        /// </summary>
        public bool IsChecked
        {
            get { return _checked; }

            set
            {
                if (_checked == value)
                {
                    return;
                }
                _checked = value;

                OnPropertyChanged("IsChecked");
            }
        }
        
        public bool IsSelected
        {
            get { return _selected; }

            set
            {
                if (_selected == value)
                {
                    return;
                }
                _selected = value;

                OnPropertyChanged("IsSelected");
            }
        }
        
        public double[] Values { get; set; }
        
        /// <summary>
        /// True as soon as Values is non-null, so an empty array still counts as downloaded. Values
        /// is a plain property, so this result changes without any notification.
        /// </summary>
        public bool HasValuesDownloaded
        {
            get { return Values != null; }
        }

        /// <summary>
        /// Auto takes GaltavexSeriesName and GaltavexMnemonic. Every other preference takes
        /// BelrobexSeriesName and BelrobexMnemonic. Only SeriesName raises a change notice.
        /// </summary>
        public void UpdateSeriesName(MnemonicPreference mnemonicPreference)
        {
            // Example: with Auto, a GaltavexSeriesName of "A" and a GaltavexMnemonic of "a" become
            // SeriesName and SeriesMnemonic. If SeriesName already equals "A", its setter stays
            // silent and no event is raised at all.
            if(mnemonicPreference.Equals(MnemonicPreference.Auto))
            {
                SeriesName = GaltavexSeriesName;
                SeriesMnemonic = GaltavexMnemonic;
            }
            else
            {
                SeriesName = BelrobexSeriesName;
                SeriesMnemonic = BelrobexMnemonic;
            }
        }
    }
}
