/*
 * User control that shows a time series' dates, frequency, name, last update and long label.
 * Setting the Series dependency property runs OnTextChanged, which clears every field and then
 * fills them from the new series; a null value leaves the fields empty. The long label goes
 * through a HyperlinkParagraph, so any links inside it become clickable.
 */
namespace SeriesDescription
{
    using System.Windows;
    using System.Windows.Controls;

    using Models.Timeseries;
    
	public partial class Series_Description : UserControl
	{
        public static readonly DependencyProperty SeriesProperty =
            DependencyProperty.Register(
            "Series",
            typeof(ITimeseriesModel),
            typeof(Series_Description),
            new FrameworkPropertyMetadata(null, OnTextChanged));
        
        public ITimeseriesModel Series
        {
            get { return (ITimeseriesModel)this.GetValue(SeriesProperty); }
            set { this.SetValue(SeriesProperty, value); }
        }

        public Series_Description()
		{
			this.InitializeComponent();

            // Named elements exist only after InitializeComponent runs, so clearing must come
            // after it.
            Clear();
        }

        private static void OnTextChanged(DependencyObject source, DependencyPropertyChangedEventArgs e)
        {
            (source as Series_Description).Clear();
            if(e.NewValue != null)
                (source as Series_Description).ShowSeriesDescription((ITimeseriesModel)e.NewValue);
        }

        public void ShowSeriesDescription(ITimeseriesModel series)
        {
            runStartDate.Text = series.StartDate.ToString();
            runEndDate.Text = series.EndDate.ToString();
            runFrequency.Text = series.Frequency;
            sLongLabel.AddText(series.LongLabel);
            runSeriesName.Text = GetSeriesName(series);
            textBlockLastUpdate.Text = series.LastUpdate.ToString();
        }
        
        private string GetSeriesName(ITimeseriesModel series)
        {
            return series.SeriesName;
        }
        
        public void BackToLastState()
        {
        }

        public void Clear()
        {
            runStartDate.Text = string.Empty;
            runEndDate.Text = string.Empty;
            runFrequency.Text = string.Empty;
            sLongLabel.ClearValue();
            runSeriesName.Text = string.Empty;
            textBlockLastUpdate.Text = string.Empty;
        }
    }
}
