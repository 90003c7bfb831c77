/*
 * Wraps one TimeseriesDataVector in a serializable, cloneable holder and forwards each operation
 * to it. Every forwarding method first checks the vector for null, because the setter accepts null
 * and Clone can copy a null vector. On null, void methods do nothing, truncate returns false and
 * ValueAt returns NaN. Clone gives the copy the result of the vector's own Clone instead of
 * sharing the reference. TimeseriesMnemonic is an unrelated one-field holder for a name string.
 */
using LANBEFEN.Timeseries.Utility;
using System;

namespace LANBEFEN.Timeseries
{
    [Serializable()]
    public class TimeseriesMnemonic
    {
        public string mnemonic;

        /// <summary>
        /// Stores the string as given; null is not rejected.
        /// </summary>
        public TimeseriesMnemonic(string mnemonic)
        {
            this.mnemonic = mnemonic;
        }
    }

    /// <summary>
    /// class TimeseriesData
    /// holds data vector for a single timeseries
    /// </summary>
    [Serializable()]
    public class TimeseriesData : ICloneable
    {
        /// <summary>
        /// Set to a new vector by the constructor, but the vector setter can later make it null.
        /// </summary>
        private TimeseriesDataVector m_data;

        #region Constructors
        public TimeseriesData()
        {
            m_data = new TimeseriesDataVector();
        }
        #endregion

        #region Properties
        public TimeseriesDataVector vector
        {
            get
            {
                return m_data;
            }
            // Accepts null, which is why every method below guards the vector before calling it.
            set
            {
                m_data = value;
            }
        }
        #endregion

        #region Public Methods
        /// <summary>
        /// sets the date range for a timeseries vector
        /// </summary>
        /// <param name="startDate"> new start date of vector </param>
        /// <param name="endDate"> new end date of vector </param>
        public void setDateRange(TimeseriesDate startDate, TimeseriesDate endDate)
        {
            if (vector != null)
            {
                vector.setDateRange(startDate, endDate);
            }
        }
        public void applyFunction(string fnName, TimeseriesOptions tso)
        {
            if (vector != null)
            {
                vector.applyFunction(fnName, tso);
            }
        }
        /// <summary>
        /// Returns false both when there is no vector and when the vector's truncate reports false,
        /// so a caller cannot tell those two cases apart.
        /// </summary>
        public bool truncate(ulong maxObservations)
        {
            bool returnVal = false;
            if (vector != null)
            {
                returnVal = vector.truncate(maxObservations);
            }
            return returnVal;
        }
        public void reverse()
        {
            if (vector != null)
            {
                vector.reverse();
            }
        }
        public void replaceNAs(TimeseriesDate endDate)
        {
            if (vector != null)
            {
                vector.replaceNAs(endDate);
            }
        }
        public void distributeTo(Frequency freq)
        {
            if (vector != null)
            {
                vector.distributeTo(freq);
            }
        }
        public void RebaseAt(TimeseriesDate date, TimeseriesDate endDate)
        {
            if (vector != null)
            {
                vector.RebaseAt(date, endDate);
            }
        }
        /// <summary>
        /// NaN here means there is no vector; what a date outside the data yields is left to the
        /// vector's own ValueAt.
        /// </summary>
        public double ValueAt(TimeseriesDate date)
        {
            double returnVal = double.NaN;
            if (vector != null)
            {
                returnVal = vector.ValueAt(date);
            }
            return returnVal;
        }
        public void Trim()
        {
            if (vector != null)
            {
                vector.Trim();
            }
        }
        public void LTrim()
        {
            if (vector != null)
            {
                vector.LTrim();
            }
        }
        public void RTrim()
        {
            if (vector != null)
            {
                vector.RTrim();
            }
        }
        #endregion

        #region ICloneable methods
        public object Clone()
        {
            TimeseriesData tsCopy = new TimeseriesData();
                // Casts the vector's Clone result back to TimeseriesDataVector; a null vector
                // stays null in the copy.
                tsCopy.vector = (vector != null) ? (TimeseriesDataVector)vector.Clone() : null;
            return tsCopy;
        }
        #endregion
    }
}
