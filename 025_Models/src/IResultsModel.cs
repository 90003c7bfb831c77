/*
 * Declares what a results model offers its views. It exposes a settable series collection with a
 * read-only series enumeration beside it, keyword and message strings, display flags, selected and
 * focused series, and a read-only filter.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using Models.ResultsFilter;
using Models.Timeseries;

namespace Models
{
    /// <summary>
    /// An implementation of an IResultsModel must support INotifyPropertyChanged().
    /// IResultsModel will notify to listeners when certain properties are changed.
    /// </summary>
    public interface IResultsModel
    {
        #region INotifyPropertyChanged

        event PropertyChangedEventHandler PropertyChanged;

        #endregion

        ObservableCollection<ITimeseriesModel> Series { get; set; }
        
        IEnumerable<ITimeseriesModel> CheckedSeries { get; }

        string Keyword { get; set; }

        string SearchedKeyword { get; set; }

        bool Incomplete { get; set; }

        string Message { get; set; }

        bool IsControlVisible { get; set; }

        bool IsSelection { get; set; }

        ITimeseriesModel CurrentSelected { get; set; }

        ITimeseriesModel CurrentFocused { get; set; }

        /// <summary>
        /// Takes object, so each implementation decides which argument types it accepts.
        /// </summary>
        void SetFocusedItem(object o);

        void ClearSelection();
        
        List<string> FilterPopertyNames { get; }

        /// <summary>
        /// Get-only, so callers adjust the existing filter rather than replace it.
        /// </summary>
        IResultsFilter Filter { get; }
    }
}
