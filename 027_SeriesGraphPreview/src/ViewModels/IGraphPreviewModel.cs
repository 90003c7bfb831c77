using System;
using System.Windows.Input;
using Magellan.Graph;
using Models.Timeseries;

namespace SeriesGraphPreview.ViewModels
{
    /// <summary>
    /// What the graph preview view asks of its model: the observations box's input rules, whether
    /// a series can be drawn, its adjuster, and the values loaded for drawing.
    /// </summary>
    public interface IGraphPreviewModel
    {
        bool ValidateObservationsInput(Key input, string text, int selectionLength);

        bool IsInitialStateValid(ITimeseriesModel series);

        GraphPreviewAdjuster GetAdjuster(ITimeseriesModel series);

        void UpdateGraphPreview(ITimeseriesModel series, Action<ITimeseriesModel, IGraphPreviewSettings, IGraphPreviewHelper> showSeriesCallback);
    }
}
