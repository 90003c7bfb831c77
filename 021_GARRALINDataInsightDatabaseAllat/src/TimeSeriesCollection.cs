using System.Collections;
using System.Collections.Generic;

namespace GARRALIN.DataInsight.Database.Allatia
{
    /// <summary>A collection of EViewsTimeSeries</summary>
    public class TimeSeriesCollection : ITimeSeriesCollection
    {
        /// <summary>A source list of timeseries to be imported to eview</summary>
        private IList<EViewsTimeSeries> _series;

        /// <summary>Initializes a new instance of a series collection class</summary>
        /// <param name="series">A list of series</param>
        public TimeSeriesCollection(IList<EViewsTimeSeries> series)
        {
            // A null list becomes empty so enumeration simply ends at once.
            _series = series ?? new List<EViewsTimeSeries>();
            // Starts before the first element, so the first MoveNext lands on index 0.
            Reset();
        }

        #region ITimeSeriesCollection Members

        /// <summary>Clean up enumerator</summary>
        public void Dispose()
        {
            // After disposal, MoveNext and Current throw, since the list they read is gone.
            _series = null;
        }

        /// <summary>Move to the next series</summary>
        /// <returns>True if we moved successfully, false if we're at the end of the collection</returns>
        public bool MoveNext()
        {
            // Index keeps growing past the end; Current then returns null rather than throwing.
            _index++;
            return IsIndexValid(_index);
        }

        /// <summary>Reset enumeration</summary>
        public void Reset()
        {
            _index = -1;
        }

        /// <summary>Get a current element</summary>
        public EViewsTimeSeries Current
        {
            get { return IsIndexValid(_index) ? _series[_index] : null; }
        }

        object IEnumerator.Current
        {
            get { return Current; }
        }

        #endregion

        private bool IsIndexValid(int index)
        {
            return index >= 0 && index < _series.Count;
        }

        private int _index;
    }
}
