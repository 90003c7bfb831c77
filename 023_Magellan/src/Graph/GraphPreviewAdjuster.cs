/*
 * Keeps the visible window of a preview chart slider inside a fixed absolute date range. The
 * window is an end date plus a count of observations, and the start date is found by stepping back
 * one period at a time with Frequency.GetPrevDate. Initialize takes the absolute range from the
 * inputs, and AdjustAllToEndDate then fits the window. SetEndDate moves the end and refits, while
 * TrySetObservations and its increment and decrement helpers keep the end and move only the start.
 * Every change is reported through PropertyChanged so a bound slider can follow.
 */
using System.ComponentModel;
using LANBEFEN.Timeseries.Utility;

namespace Magellan.Graph
{
    //This class controls the Slider in preview chart	
    public class GraphPreviewAdjuster : INotifyPropertyChanged
    {
        private Frequency.FrequencyCode frequencyCode;
        /// <summary>
        /// Window size used by the constructors that take no display count.
        /// </summary>
        private readonly int DEFAULT_OBSERVATIONS = 50;
        private static int DEFAULT_MIN_OBSERVATIONS = 2;
        private int maxObservations;
        private int minObservations;

        private System.DateTime oldEndDate;
        private System.DateTime endDate;

        private int observations;

        private int oldObservations;

        private System.DateTime startDate;

        private System.DateTime oldStartDate;

        private System.DateTime absoluteStartDate;

        private System.DateTime absoluteEndDate;

        /// <summary>
        /// Upper bound on the count TrySetObservations accepts, checked before any date walk.
        /// </summary>
        private static int ABSOLUTE_MAXIMUM_OBSERVATIONS = 99999;

        /// <summary>
        /// Set to false by SetEndDate when the requested end date lies outside the absolute range;
        /// TrySetObservations resets it to true unless the end date is still out of range.
        /// </summary>
        public bool AreDatesValid;

        public System.DateTime AbsoluteStartDate
        {
            get
            {
                return absoluteStartDate;
            }
        }

        public System.DateTime AbsoluteEndDate
        {
            get
            {
                return absoluteEndDate;
            }
        }

        public System.DateTime StartDate
        {
            get
            {
                return startDate;
            }
        }

        public System.DateTime EndDate
        {
            get
            {
                return endDate;
            }
        }

        /// <summary>
        /// Writes go through TrySetObservations and its result is dropped, so a rejected value
        /// leaves the count unchanged with no signal.
        /// </summary>
        public int Observations //how many observations the start date should be adjusted to
        {
            get
            {
                return observations;
            }
            set
            {
                TrySetObservations(value);
            }
        }

        public GraphPreviewAdjuster(Frequency.FrequencyCode freqCode, int maxObservations, System.DateTime startDateInput, System.DateTime endDateInput, int minObservations, int displayObservations)
        {
            Initialize(freqCode, maxObservations, startDateInput, endDateInput, minObservations, displayObservations);
        }

        public GraphPreviewAdjuster(Frequency.FrequencyCode freqCode, int maxObservations, System.DateTime startDateInput, System.DateTime endDateInput, int minObservations)
        {
            Initialize(freqCode, maxObservations, startDateInput, endDateInput, minObservations, DEFAULT_OBSERVATIONS);
        }

        public GraphPreviewAdjuster(Frequency.FrequencyCode freqCode, int maxObservations, System.DateTime startDateInput, System.DateTime endDateInput)
        {
            Initialize(freqCode, maxObservations, startDateInput, endDateInput, DEFAULT_MIN_OBSERVATIONS, DEFAULT_OBSERVATIONS);
        }

        private void Initialize(Frequency.FrequencyCode freqCode, int maxObservations, System.DateTime startDateInput, System.DateTime endDateInput, int minObservations, int displayObservations)
        {
            this.frequencyCode = freqCode;
            this.maxObservations = maxObservations;
            this.minObservations = minObservations;
            this.oldObservations = this.observations;
            this.startDate = startDateInput;
            this.endDate = endDateInput;

            this.oldStartDate = startDateInput;

            this.absoluteStartDate = startDateInput;
            this.absoluteEndDate = endDateInput;

            // An end date after today is pulled back to today when the start is not in the future;
            // when both lie in the future the end date is kept. Either way the absolute end date
            // keeps the original input.
            if (endDateInput <= System.DateTime.Today)
            {
                this.endDate = endDateInput;
            }
            else if (startDate <= System.DateTime.Today)
            {
                this.endDate = System.DateTime.Today;
            }

            this.observations = displayObservations;
            AdjustAllToEndDate();
        }

        public bool SetEndDate(System.DateTime endDate)
        {
            // An out-of-range end date is still stored but not fitted, and the method returns true
            // just as after a real change, so only AreDatesValid tells the two apart.
            AreDatesValid = true;
            this.endDate = endDate;
            if (endDate > absoluteEndDate)
            {
                AreDatesValid = false;
                return true;
            }
            if (endDate < absoluteStartDate)
            {
                AreDatesValid = false;
                return true;
            }
            return AdjustAllToEndDate();
        }

        //sets end date to either fixed point or absolute end date, adjusts start date accordingly
        private bool AdjustAllToEndDate()
        {
            var areChanges = false;
            var observationsToPrint = 1;
            var adjStartdate = endDate;
            var oldStartDate = endDate;

            // The count starts at 1 for the end date itself and grows with each step back. The
            // walk stops at the absolute start, at the target count, or one step past the absolute
            // start, which is undone. For example, a target of 50 with only 12 periods from the
            // absolute start to the end date ends with a count of 12. A target of 1 or less never
            // equals the count, which is already 2 after the first step, so the walk runs to the
            // absolute start.
            for (; ; )
            {
                oldStartDate = adjStartdate;
                adjStartdate = Frequency.GetPrevDate(adjStartdate, this.frequencyCode);
                observationsToPrint++;
                if (adjStartdate < absoluteStartDate)
                {
                    adjStartdate = oldStartDate;
                    observationsToPrint--;
                    break;
                }
                if (adjStartdate == absoluteStartDate || observationsToPrint == observations)
                {
                    break;
                }
            }

            if (observations != observationsToPrint)
            {
                observations = observationsToPrint;
                areChanges = true;
            }

            if (startDate != adjStartdate)
            {
                startDate = adjStartdate;
                areChanges = true;
            }

            // A window that shrank to the end date alone, or that holds fewer than minObservations
            // points, is replaced by the full absolute range with maxObservations. For example, an
            // end date equal to the absolute start gives a count of 1 and triggers this reset.
            if (adjStartdate == endDate || observations < minObservations)
            {
                endDate = absoluteEndDate;
                startDate = absoluteStartDate;
                observations = maxObservations;
                areChanges = true;
            }

            // All three properties are raised together, even when only one changed.
            if (areChanges)
            {
                OnPropertyChanged(new PropertyChangedEventArgs("StartDate"));
                OnPropertyChanged(new PropertyChangedEventArgs("EndDate"));
                OnPropertyChanged(new PropertyChangedEventArgs("Observations"));
            }

            return areChanges;
        }

        public bool TryIncrementObservations()
        {
            return TrySetObservations(observations + 1);
        }

        public bool TryDecrementObservations()
        {
            return TrySetObservations(observations - 1);
        }

        public bool TrySetObservations(int observationsToSet)
        {
            // While the end date is outside the absolute range the request is refused, and
            // AreDatesValid stays false as SetEndDate left it.
            if (endDate > absoluteEndDate || endDate < absoluteStartDate)
            {
                return false;
            }
            AreDatesValid = true;

            if (observationsToSet < minObservations)
            {
                return false;
            }
            if (observationsToSet > ABSOLUTE_MAXIMUM_OBSERVATIONS)
            {
                return false;
            }

            bool areChanges;
            // The helper may return fewer observations than requested when the absolute start
            // comes first; that smaller count is stored and true is still returned. Observations
            // is raised even when its value did not change.
            var observationsToAssign = TryAdjustStartDateToNewObservationsValue(observationsToSet, out areChanges);
            observations = observationsToAssign;
            OnPropertyChanged(new PropertyChangedEventArgs("Observations"));

            return true;
        }

        /// <summary>
        /// Walks back from the end date like AdjustAllToEndDate, but after overshooting the
        /// absolute start it steps forward once with GetNextDate instead of keeping the previous
        /// date. For example, monthly with end December and absolute start October, a request for 5
        /// reaches September with i at 4, then is pulled back to October with 3 observations.
        /// </summary>
        private int TryAdjustStartDateToNewObservationsValue(int newObservationsValue, out bool areChanges)
        {
            var iterDate = endDate;
            var i = 1;
            while (iterDate >= absoluteStartDate)
            {
                iterDate = Frequency.GetPrevDate(iterDate, this.frequencyCode);
                i++;
                if (i == newObservationsValue) break;
            }

            if (iterDate < absoluteStartDate)
            {
                i--;
                iterDate = Frequency.GetNextDate(iterDate, this.frequencyCode);
            }

            areChanges = false;
            if (startDate != iterDate)
            {
                startDate = iterDate;
                OnPropertyChanged(new PropertyChangedEventArgs("StartDate"));
                areChanges = true;
            }

            return i;
        }

        public event PropertyChangedEventHandler PropertyChanged;

        public void OnPropertyChanged(PropertyChangedEventArgs e)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, e);
            }
        }
    }
}
