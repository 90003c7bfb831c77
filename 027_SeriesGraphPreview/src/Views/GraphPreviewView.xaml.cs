/*
 * WPF view that hosts the WinForms chart control and the observations box for one series. Setting
 * Series clears the view and asks the view model to update the preview; its callback lands in
 * ShowSeries. ShowSeries validates the first series, fetches an adjuster, binds it to the
 * observations box, and gives the chart the list followed by the adjuster's date window. After
 * that, adjuster property changes and SetSeriesEndDate move the window: the chart is redrawn while
 * the dates are valid and hidden when they are not. The view model is resolved through the service
 * locator on every access.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using Magellan.Graph;
using Models.Timeseries;
using Microsoft.Practices.ServiceLocation;
using SeriesGraphPreview.ViewModels;

namespace SeriesGraphPreview.Views
{
    public partial class GraphPreviewView : UserControl
    {
        public ITimeseriesModel Series
        {
            get { return (ITimeseriesModel)GetValue(SeriesProperty); }
            set { SetValue(SeriesProperty, value); }
        }

        public static readonly DependencyProperty SeriesProperty =
            DependencyProperty.Register("Series", typeof (ITimeseriesModel), typeof (GraphPreviewView),
                new FrameworkPropertyMetadata(null, OnSeriesChanged));

        private static void OnSeriesChanged(DependencyObject source, DependencyPropertyChangedEventArgs e)
        {
            var seriesGraph = source as GraphPreviewView;
            if (seriesGraph == null) { return; }

            // Clear first, so the old graph disappears even when the new value is null.
            seriesGraph.Clear();

            var newSeries = e.NewValue as ITimeseriesModel;
            if (newSeries == null) { return; }

            // The callback may receive a null series; it becomes a null list, and ShowSeries then
            // hides the chart.
            seriesGraph.ViewModel.UpdateGraphPreview(newSeries, (ts, settings, helper) =>
            {
                var seriesList = ts == null ? null : new List<ITimeseriesModel> { ts };
                seriesGraph.ShowSeries(seriesList, settings, helper);
            });
        }

        private GraphPreviewAdjuster _adjuster;

        public IGraphPreviewModel ViewModel
        {
            get { return ServiceLocator.Current.GetInstance<IGraphPreviewModel>(); }
        }

        public GraphPreviewView()
        {
            InitializeComponent();

            Clear();
        }

        /// <summary>
        /// Only the first series decides validity and supplies the adjuster, though the whole list
        /// is drawn.
        /// </summary>
        public void ShowSeries(IList<ITimeseriesModel> seriesList, IGraphPreviewSettings settings, IGraphPreviewHelper helper)
        {
            ctrlGraphPreview.Visible = true;
            ObservationsControl.Visibility = Visibility.Visible;
            lblObs.Visibility = Visibility.Visible;

            if (seriesList != null && seriesList.Count > 0)
            {
                ObservationsMode();

                var series = seriesList[0];

                if (ViewModel.IsInitialStateValid(series))
                {
                    DataValidMode();

                    _adjuster = ViewModel.GetAdjuster(series);

                    tbObservations.DataContext = _adjuster;

                    // From here on, the chart follows adjuster changes through
                    // AdjusterPropertyChanged.
                    _adjuster.PropertyChanged += AdjusterPropertyChanged;

                    ctrlGraphPreview.ShowSeries(seriesList, settings, helper);

                    // The chart's ShowSeries reopens its date filter, so this call must follow it
                    // to apply the adjuster's window.
                    ctrlGraphPreview.ChangeRange(_adjuster.StartDate, _adjuster.EndDate);
                }
                else
                {
                    _adjuster = null;
                    DataInvalidMode();
                }
            }
            else
            {
                // Nothing to show: hide the chart and the observations controls, but keep their
                // layout space.
                ctrlGraphPreview.Visible = false;
                ObservationsControl.Visibility = Visibility.Hidden;
                lblObs.Visibility = Visibility.Hidden;
            }
        }

        private void ObservationsMode()
        {
            ObservationsColumn.Width = new GridLength(44);
        }

        private void NoObservationsMode()
        {
            ObservationsColumn.Width = new GridLength(0);
        }

        /// <summary>
        /// Returns false only when no valid series has produced an adjuster; otherwise it returns
        /// true, whether or not the dates changed or are valid.
        /// </summary>
        public bool SetSeriesEndDate(DateTime newEndDate)
        {
            if (_adjuster == null)
            {
                return false;
            }

            // A date past both the absolute end and the absolute start is clamped to the absolute
            // end; with absolute dates from January to June, August becomes June.
            if (newEndDate > _adjuster.AbsoluteEndDate && newEndDate > _adjuster.AbsoluteStartDate)
            {
                newEndDate = _adjuster.AbsoluteEndDate;
            }

            if (_adjuster != null)
            {
                var datesChanged = _adjuster.SetEndDate(newEndDate);

                if (_adjuster.AreDatesValid)
                {
                    DataValidMode();
                    // Redraw only when the adjuster reports that its dates moved.
                    if (datesChanged)
                    {
                        ctrlGraphPreview.ChangeRange(_adjuster.StartDate, _adjuster.EndDate);
                    }
                }
                else
                {
                    DataInvalidMode();
                }

                return true;
            }

            return false;
        }

        private void DataValidMode()
        {
            graphHost.Visibility = Visibility.Visible;
            ctrlGraphPreview.Visible = true;
            ObservationsControl.Visibility = Visibility.Visible;
            lblObs.Visibility = Visibility.Visible;
        }

        private void DataInvalidMode()
        {
            // Hides both the host element and the WinForms control inside it, along with the
            // observations box and its label.
            graphHost.Visibility = Visibility.Hidden;
            ctrlGraphPreview.Visible = false;
            ObservationsControl.Visibility = Visibility.Hidden;
            lblObs.Visibility = Visibility.Hidden;
        }

        private void AdjusterPropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            if (_adjuster == null)
            {
                return;
            }

            // Any adjuster property change reapplies the current window while the dates are valid;
            // invalid dates hide the graph.
            if (_adjuster.AreDatesValid)
            {
                ctrlGraphPreview.ChangeRange(_adjuster.StartDate, _adjuster.EndDate);
            }
            else
            {
                DataInvalidMode();
            }
        }

        private void ButtonDown_OnClick(object sender, RoutedEventArgs e)
        {
            if (_adjuster == null)
            {
                return;
            }

            _adjuster.TryDecrementObservations();
        }

        private void ButtonUp_OnClick(object sender, RoutedEventArgs e)
        {
            if (_adjuster == null)
            {
                return;
            }

            _adjuster.TryIncrementObservations();
        }

        private void TextBoxKeyDown(object sender, KeyEventArgs e)
        {
            if (!ViewModel.ValidateObservationsInput(e.Key, tbObservations.Text, tbObservations.SelectionLength))
            {
                // Refused keys are marked handled, so they never reach the text box.
                e.Handled = true;
                return;
            }

            if (e.Key != Key.Return)
            {
                return;
            }

            // Return pushes the typed text to the bound adjuster property at once, without waiting
            // for the binding's usual update.
            var binding = tbObservations.GetBindingExpression(TextBox.TextProperty);
            if (binding != null)
            {
                binding.UpdateSource();
            }
        }

        public void Clear()
        {
            // Shows the host again to undo DataInvalidMode, then empties and hides the chart
            // control. The observations box and label are collapsed, so they take no layout space
            // until ShowSeries shows them.
            DataValidMode();

            ctrlGraphPreview.Clear();
            ctrlGraphPreview.Visible = false;
            ObservationsControl.Visibility = Visibility.Collapsed;
            lblObs.Visibility = Visibility.Collapsed;
        }
    }
}
