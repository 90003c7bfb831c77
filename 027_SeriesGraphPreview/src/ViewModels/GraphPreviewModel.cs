/*
 * View model for the graph preview: it filters keys typed into the observations box, decides
 * whether a series can be previewed at all, and hands adjuster creation and preview updates to the
 * injected helper.
 */
using System;
using System.Windows.Input;
using Magellan.Graph;
using Models.Timeseries;

namespace SeriesGraphPreview.ViewModels
{
    public class GraphPreviewModel : IGraphPreviewModel
    {
        private readonly IGraphPreviewSettings _settings;
        private readonly IGraphPreviewHelper _helper;

        public GraphPreviewModel(IGraphPreviewSettings settings, IGraphPreviewHelper helper)
        {
            _settings = settings;
            _helper = helper;
        }

        /// <summary>
        /// Always accepts Return. Refuses any key once the text holds five characters and no
        /// selection would be replaced. Otherwise it allows only top-row digits, or keypad digits
        /// while NumLock is on; every other key, editing and arrow keys included, is refused.
        /// </summary>
        public bool ValidateObservationsInput(Key input, string text, int selectionLength)
        {
            if (input == Key.Return)
            {
                return true;
            }

            if (selectionLength <= 0 && text.Length == 5)
            {
                return false;
            }


            if (Keyboard.IsKeyToggled(Key.NumLock) && (input >= Key.NumPad0 && input <= Key.NumPad9))
            {
                return true;
            }

            if (input >= Key.D0 && input <= Key.D9)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// A series can be previewed only with set, distinct start and end dates, a MaxObservations
        /// above 1, at least two downloaded values, and at least one value that is not NaN; the
        /// checks run in this order and stop at the first failure.
        /// </summary>
        public bool IsInitialStateValid(ITimeseriesModel series)
        {
            if (series.StartDate.Value == DateTime.MinValue || series.EndDate.Value == DateTime.MinValue)
            {
                return false;
            }

            if (series.StartDate.Value == series.EndDate.Value)
            {
                return false;
            }

            if (_settings.MaxObservations <= 1)
            {
                return false;
            }

            if (!series.HasValuesDownloaded || series.Values.Length <= 1)
            {
                return false;
            }

            var dataFound = false;
            foreach (var value in series.Values)
            {
                if (!double.IsNaN(value))
                {
                    dataFound = true;
                    break;
                }
            }
            return dataFound;
        }

        public GraphPreviewAdjuster GetAdjuster(ITimeseriesModel series)
        {
            return _helper.GetAdjuster(series);
        }

        public void UpdateGraphPreview(ITimeseriesModel series, Action<ITimeseriesModel, IGraphPreviewSettings, IGraphPreviewHelper> showSeriesCallback)
        {
            _helper.UpdateGraphPreview(series, showSeriesCallback);
        }
    }
}
