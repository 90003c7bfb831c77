/*
 * Holds the state of a search results list for data binding: the series collection, its count, the
 * keyword texts, and which series is selected or focused. Setting Series recomputes Count, and
 * setting SearchedKeyword toggles ShowClearButton. Setting CurrentSelected, directly or through
 * the SeriesSelected command, updates IsSelection. Most setters skip equal values and raise
 * PropertyChanged with the property's name. The injected results filter is reset once on
 * construction and then exposed unchanged through Filter.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Windows.Input;
using Microsoft.Practices.Prism.Commands;
using Models.ResultsFilter;
using Models.Timeseries;

namespace Models
{
    public class ResultsModel : IResultsModel
    {
        /// <summary>
        /// Supplied by the caller and reset in the constructor; the model never replaces it.
        /// </summary>
        private readonly IResultsFilter _filter;

        bool _showClearButton;

        private ObservableCollection<ITimeseriesModel> _series;
        private string _keyword;
        private string _searchedKeyword;
        private int _count;
        private bool _incomplete;

        private string _message;

        bool _isControlVisible;

        bool _isSelection;

        private ITimeseriesModel _currentSelected;
        private ITimeseriesModel _currentFocused;

        /// <summary>
        /// Builds a new five-item list on every read, so a caller can change the returned list
        /// without affecting later reads.
        /// </summary>
        public List<string> FilterPopertyNames
        {
            get
            {
                return new List<string>
                    {
                        "Real",
                        "Nominal",
                        "NSA",
                        "SA",
                        "Discontinued"
                    };
            }
        }

        public IResultsFilter Filter
        {
            get { return _filter; }
        }
        
        public ICommand SeriesSelected { get;  private set; }
       
        /// <summary>
        /// The filter is reset before anything else uses it, so a new results model starts from the
        /// filter's default state. The command's parameter becomes CurrentSelected, which also sets
        /// IsSelection; a null parameter clears the selection.
        /// </summary>
        public ResultsModel(IResultsFilter filter)
        {
            _filter = filter;
            _filter.ResetFilters();
            SeriesSelected = new DelegateCommand<ITimeseriesModel>(obj=>CurrentSelected=obj);
        }

        #region Property changed notification

        public event PropertyChangedEventHandler PropertyChanged;

        private void OnPropertyChanged(string propertyname)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyname));
            }
        }

        #endregion

        public bool ShowClearButton
        {
            get { return _showClearButton; }
            set
            {
                if (_showClearButton == value)
                {
                    return;
                }

                _showClearButton = value;
                OnPropertyChanged("ShowClearButton");
            }
        }

        public ObservableCollection<ITimeseriesModel> Series
        {
            get { return _series; }
            // Count is recomputed from the new collection before Series is announced, so a
            // listener reacting to Series already sees the matching Count. Series must not be
            // null, because Count() is called on the new value straight away.
            set
            {
                    _series = value;
                Count = _series.Count();
                OnPropertyChanged("Series");
            }
        }

        /// <summary>
        /// Filters on IsSelected, not IsChecked, and is evaluated lazily, so each enumeration
        /// reflects the flags at that moment. Series must be set before this is enumerated.
        /// </summary>
        public IEnumerable<ITimeseriesModel> CheckedSeries { get { return from s in _series where s.IsSelected select s;} }
        
        /// <summary>
        /// Resets both flags on every series, then drops focus and selection; clearing
        /// CurrentSelected also turns IsSelection off. ToList takes a snapshot so that List.ForEach
        /// can be used.
        /// </summary>
        public void ClearSelection()
        {
            _series.ToList().ForEach(s=>{s.IsSelected = false; s.IsChecked = false;});
            CurrentFocused = null;
            CurrentSelected = null;
        }

        public string Keyword
        {
            get { return _keyword; }
            set
            {
                if (_keyword == value)
                {
                    return;
                }

                _keyword = value;
                OnPropertyChanged("Keyword");
            }
        }

        public string SearchedKeyword
        {
            get { return _searchedKeyword; }
            // Only ShowClearButton raises a notification here. A null or empty value hides the
            // clear button, and anything else, such as "gdp", shows it. The value also feeds
            // ResultsCount.
            set
            {
                if (_searchedKeyword == value)
                {
                    return;
                }

                _searchedKeyword = value;
                ShowClearButton = !(string.IsNullOrEmpty(_searchedKeyword));
            }
        }

        public int Count
        {
            get { return _count; }
            set
            {
                if (_count == value)
                {
                    return;
                }

                _count = value;
                OnPropertyChanged("Count");
            }
        }

        public bool Incomplete
        {
            get { return _incomplete; }
            set
            {
                if (_incomplete == value)
                {
                    return;
                }

                _incomplete = value;
                OnPropertyChanged("Incomplete");
            }
        }

        public string Message
        {
            get { return _message; }
            set
            {
                if (_message == value)
                {
                    return;
                }

                _message = value;
                OnPropertyChanged("Message");
            }
        }

        public bool IsControlVisible
        {
            get { return _isControlVisible; }
            set
            {
                if (_isControlVisible == value)
                {
                    return;
                }

                _isControlVisible = value;
                OnPropertyChanged("IsControlVisible");
            }
        }

        public bool IsSelection
        {
            get { return _isSelection; }
            set
            {
                if (_isSelection == value)
                {
                    return;
                }

                _isSelection = value;
                OnPropertyChanged("IsSelection");
            }
        }

        /// <summary>
        /// Built on each read from Count and the trimmed SearchedKeyword. Count 12 with "  gdp "
        /// gives "12 timeseries for gdp"; with a null or empty keyword it gives "12 timeseries".
        /// </summary>
        public string ResultsCount 
        { 
            get
            {
                return string.IsNullOrEmpty(SearchedKeyword) ? Count.ToString() + " timeseries" : Count + " timeseries for " + SearchedKeyword.Trim();
            }
        } 
        
        public ITimeseriesModel CurrentSelected
        {
            get { return _currentSelected; }
            // Compared by reference, so assigning the same instance again raises nothing.
            // CurrentSelected is announced first, then IsSelection follows: a non-null value sets
            // it true and null sets it false.
            set
            {
                if (ReferenceEquals(_currentSelected, value))
                {
                    return;
                }

                _currentSelected = value;
                OnPropertyChanged("CurrentSelected");
                IsSelection = value != null;
            }
        }

        public ITimeseriesModel CurrentFocused
        {
            get { return _currentFocused; }
            // Focus is tracked separately from selection and does not touch IsSelection.
            set
            {
                if (ReferenceEquals(_currentFocused, value))
                {
                    return;
                }

                _currentFocused = value;
                OnPropertyChanged("CurrentFocused");
            }
        }

        /// <summary>
        /// Accepts an untyped object and ignores null or anything that is not an ITimeseriesModel,
        /// leaving the current focus as it is.
        /// </summary>
        public void SetFocusedItem(object o)
        {
            if (o == null || !(o is ITimeseriesModel)) return;
            CurrentFocused = o as ITimeseriesModel;
        }
    }
}
