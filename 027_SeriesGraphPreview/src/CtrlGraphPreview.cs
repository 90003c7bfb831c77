/*
 * Draws one or more time series as line charts in a single reusable chart area and fits the axis
 * labels to the available pixels. ShowSeries stores the series, settings and helper, then rebuilds
 * the graph. ChangeRange stores a date window, pins the X axis to it and rebuilds again, so the
 * helper's point callback drops values outside the window. The chart area from the designer is
 * detached in the constructor and attached only while a non-empty list is shown, so an attached
 * area means a graph is up. After each rebuild, resize and paint, RecalcXAxis picks label units
 * and step, and RecalcYAxis halves or doubles the grid interval.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;
using Models.Timeseries;
using Magellan.Graph;
using PaintEventArgs = System.Windows.Forms.PaintEventArgs;

namespace SeriesGraphPreview
{
    public partial class CtrlGraphPreview : UserControl
    {
        /// <summary>
        /// The one chart area built by the designer, kept here while detached so it can be re-added
        /// with its styling and X-axis limits on each rebuild.
        /// </summary>
        private readonly ChartArea chartArea;
        /// <summary>
        /// Every X-axis label setting applied since the last rebuild, range change or resize;
        /// RecalcXAxis skips any candidate equal to an entry here.
        /// </summary>
        private readonly IList<XAxisLabelsParameters> lastXAxisParameters = new List<XAxisLabelsParameters>();
        /// <summary>
        /// Inclusive date window used to filter points; MinValue and MaxValue stand for an open
        /// end.
        /// </summary>
        DateTime _startDate, _endDate;

        IList<ITimeseriesModel> _seriesList;

        /// <summary>
        /// Supplied with each ShowSeries call and reused by later rebuilds: the colors cap how many
        /// series are drawn, and the helper turns each series into points.
        /// </summary>
        private IGraphPreviewSettings _settings;
        private IGraphPreviewHelper _helper;

        public CtrlGraphPreview()
        {
            InitializeComponent();

            // Take the designer-built area and detach it, so the chart starts empty until
            // ShowSeriesGraph attaches it again.
            chartArea = dundasChart.ChartAreas[0];
            dundasChart.ChartAreas.Clear();

            _startDate = DateTime.MinValue;
            _endDate = DateTime.MaxValue;
        }

        /// <summary>
        /// Sets alpha to 192 of 255 (about 75% opaque) and keeps the color's RGB.
        /// </summary>
        private static Color GraphColor(Color color)
        {
            return Color.FromArgb(192, color);
        }

        public void SetFirstSeriesColor(Color color)
        {
            SetSeriesColor(0, color);
        }

        /// <summary>
        /// The index follows the order in which ShowSeriesGraph added series, and that order skips
        /// series without values; an index at or past the series count is ignored.
        /// </summary>
        public void SetSeriesColor(int index, Color color)
        {
            if (dundasChart.Series.Count > 0 && dundasChart.Series.Count > index)
            {
                dundasChart.Series[index].Color = GraphColor(color);
            }
        } 
        
        public void Clear()
        {
            _seriesList = null;
            ClearGraph();
        }

        private void ClearGraph()
        {
            // Return any fixed Y interval set by RecalcYAxis to automatic before detaching,
            // because the same area object is reused on the next rebuild and would keep the old
            // spacing.
            if (dundasChart.ChartAreas.Count > 0)
            {
                dundasChart.ChartAreas[0].AxisY.Interval = double.NaN;
            }

            dundasChart.Series.Clear();
            dundasChart.ChartAreas.Clear();
            // Hide the "no values" title; ShowSeriesGraph shows it again only when every drawn
            // series is all missing.
            dundasChart.Titles[0].Visible = false;
        }

        /// <summary>
        /// Replaces the data, settings and helper and reopens the point filter to unbounded before
        /// rebuilding; a caller wanting a narrower window calls ChangeRange afterwards.
        /// </summary>
        public void ShowSeries(IList<ITimeseriesModel> newSeriesList, IGraphPreviewSettings settings, IGraphPreviewHelper helper)
        {
            _seriesList = newSeriesList;
            _settings = settings;
            _helper = helper;

            _startDate = DateTime.MinValue;
            _endDate = DateTime.MaxValue;

            ShowSeriesGraph();
        }

        private void ShowSeriesGraph()
        {
            // Rebuild from scratch, so a null or empty list leaves an empty chart with no area
            // attached.
            ClearGraph();

            bool allValuesMissing = false;

            if (_seriesList != null && _seriesList.Count > 0)
            {
                // Assume all values are missing until a drawn series reports one; if no series
                // gets drawn at all, the flag stays true and the title appears.
                allValuesMissing = true;

                dundasChart.ChartAreas.Add(chartArea);

                var offset = 0;

                foreach (var series in _seriesList)
                {
                    // Series take colors by position in SeriesColors, and the loop stops once
                    // every color is used; with three colors and five series, at most three are
                    // drawn.
                    if (offset >= _settings.SeriesColors.Length)
                    {
                        break;
                    }

                    // A series without downloaded values is skipped without using up a color or a
                    // series name.
                    if (!series.HasValuesDownloaded || series.Values.Length <= 0) continue;
                    
                    // Named by its drawing position, which is the index that SetSeriesColor takes.
                    var s = dundasChart.Series.Add(offset.ToString());
                    s.ChartType = SeriesChartType.Line;
                    s.Color = GraphColor(_settings.SeriesColors[offset]);
                    s.BorderWidth = 1;
                    s.BorderDashStyle = ChartDashStyle.Solid;
                    s.MarkerStyle = MarkerStyle.None;
                    s.ShadowOffset = 0;
                    s.EmptyPointStyle.Color = Color.Black;

                    // The helper calls this once per value. Points outside the inclusive window
                    // are dropped, and NaN values are still added but flagged empty, so the chart
                    // treats them as empty points styled by EmptyPointStyle.
                    Action<DateTime, double> addDataPointToSeries = (dt, val) =>
                    {
                        if (dt < _startDate || dt > _endDate)
                        {
                            return;
                        }

                        var index = s.Points.AddXY(dt, val);

                        if (double.IsNaN(val))
                        {
                            s.Points[index].IsEmpty = true;
                        }
                    };

                    bool areAllNA;
                    _helper.ConvertToDataPoints(series, addDataPointToSeries, out areAllNA);

                    // A single series with a value clears the flag for the whole set.
                    allValuesMissing = allValuesMissing && areAllNA;

                    offset++;
                }

                if (allValuesMissing)
                {
                    if (dundasChart.Series.Count > 0)
                    {
                        // Remove any points that were added, so the area shows only the title.
                        foreach (var s in dundasChart.Series)
                        {
                            s.Points.Clear();
                        }
                    }

                    dundasChart.Titles[0].Visible = _seriesList.Count > 0;
                }
                else
                {
                    // Fit the axes to the added points before their bounds are read below.
                    dundasChart.ChartAreas[0].RecalculateAxesScale();
                }

                // Switch the Y labels to scientific notation with two decimals when the axis
                // reaches a billion in either direction; an empty format restores the default
                // numbering.
                if (dundasChart.ChartAreas[0].AxisY.Maximum >= 1e9 || dundasChart.ChartAreas[0].AxisY.Minimum <= -1e9)
                {
                    dundasChart.ChartAreas[0].AxisY.LabelStyle.Format = "e2";
                }
                else
                {
                    dundasChart.ChartAreas[0].AxisY.LabelStyle.Format = String.Empty;
                }

                // Forget earlier X settings, so RecalcXAxis applies its result even if it equals
                // one used before.
                lastXAxisParameters.Clear();
                dundasChart.ChartAreas[0].RecalculateAxesScale();
                RecalcXAxis();
                RecalcYAxis();
            }
        }

        /// <summary>
        /// Stores the window and, when an area is attached, pins the X axis to it; an open end
        /// (MinValue or MaxValue) is left on automatic scaling. The rebuild then filters points to
        /// the window. The pinned limits stay on the detached area through the rebuild, because
        /// ClearGraph resets only the Y interval.
        /// </summary>
        public void ChangeRange(DateTime newStartDate, DateTime newEndDate)
        {
            _startDate = newStartDate;
            _endDate = newEndDate;

            lastXAxisParameters.Clear();

            if (dundasChart.ChartAreas.Count > 0)
            {
                if (_startDate > DateTime.MinValue)
                {
                    dundasChart.ChartAreas[0].AxisX.Minimum = _startDate.ToOADate();
                }
                else
                {
                    dundasChart.ChartAreas[0].AxisX.Minimum = double.NaN;
                }
                if (_endDate < DateTime.MaxValue)
                {
                    dundasChart.ChartAreas[0].AxisX.Maximum = _endDate.ToOADate();
                }
                else
                {
                    dundasChart.ChartAreas[0].AxisX.Maximum = double.NaN;
                }
                dundasChart.ChartAreas[0].RecalculateAxesScale();
            }

            ShowSeriesGraph();
        }

        /// <summary>
        /// Inputs and result of one X-axis label choice; the struct's default Equals compares every
        /// field, and HaveNewXAxisParameters relies on that.
        /// </summary>
        struct XAxisLabelsParameters
        {
            public Size chartSize;
            public int axisLength;
            public int axisInterval;
            public DateTimeIntervalType axisIntervalType;
        }

        /// <summary>
        /// Picks the label unit, step and format from the axis length in pixels and its span in
        /// days (OLE Automation dates count in days), aiming at about one label every 50 pixels.
        /// </summary>
        private void RecalcXAxis()
        {
            if (dundasChart.ChartAreas.Count > 0)
            {
                var xAxis = dundasChart.ChartAreas[0].AxisX;

                var axisLength = 0;
                double axisDuration = 0;

                // Without set limits, or with a zero or negative length or span, the axis is left
                // unchanged.
                if (!double.IsNaN(xAxis.Minimum) && !double.IsNaN(xAxis.Maximum))
                {
                    axisLength = (int) (xAxis.ValueToPixelPosition(xAxis.Maximum) - xAxis.ValueToPixelPosition(xAxis.Minimum));
                    axisDuration = xAxis.Maximum - xAxis.Minimum;
                }

                if (axisLength > 0 && axisDuration > 0)
                {
                    var axisParameters = new XAxisLabelsParameters();
                    string format;

                    // Days covered by 50 pixels; for example, 730 days over 400 pixels gives
                    // 91.25.
                    var days = axisDuration*50/axisLength;

                    if (days > 180)
                    {
                        // if more than 0.5 years, show Years
                                            
                        axisParameters.axisIntervalType = DateTimeIntervalType.Years;
                        format = "yyyy";

                        // For example, 912.5 days gives ceil(2.5) = 3 years, which is raised to
                        // the next multiple of five, 5; steps of 1 or 2 years are kept.
                        days = Math.Ceiling(days/365);
                        if (days > 2 && days%5 > 0)
                        {
                            days = days + 5 - days%5;
                        }

                    }
                    else if (days > 7*2)
                    {
                        // if more than 2 weeks, show Months
                        
                        axisParameters.axisIntervalType = DateTimeIntervalType.Months;
                        format = "MMM yyyy";

                        // For example, 91.25 days gives ceil(3.04) = 4 months, and any step above
                        // 3 becomes 6.
                        days = Math.Ceiling(days/30);
                        if (days > 3)
                        {
                            days = 6;
                        }
                    }
                    else
                    {
                        // else show Days

                        axisParameters.axisIntervalType = DateTimeIntervalType.Days;
                        format = "d";

                        days = Math.Ceiling(days);
                    }
                    
                    // Chart size and axis length go into the record, so a different layout counts
                    // as new even with the same step.
                    axisParameters.chartSize = dundasChart.Size;
                    axisParameters.axisLength = axisLength;
                    axisParameters.axisInterval = (int) days;

                    // Apply only a combination not already applied since the history was last
                    // cleared; Paint calls this method on every repaint.
                    if (HaveNewXAxisParameters(axisParameters))
                    {
                        xAxis.Interval = axisParameters.axisInterval;
                        xAxis.IntervalType = axisParameters.axisIntervalType;
                        xAxis.LabelStyle.Format = format;

                        lastXAxisParameters.Add(axisParameters);
                    }

                }
            }
        }

        /// <summary>
        /// Aims for Y grid lines about 20 to 40 pixels apart by halving or doubling the current
        /// interval at most once per call; repeated paints move it one step at a time.
        /// </summary>
        private void RecalcYAxis()
        {
            if (dundasChart.ChartAreas.Count > 0)
            {
                var yAxis = dundasChart.ChartAreas[0].AxisY;

                var axisLength = 0;
                double axisHeight = 0;

                if (!double.IsNaN(yAxis.Minimum) && !double.IsNaN(yAxis.Maximum))
                {
                    // The minimum maps to the larger pixel value because pixel Y grows downward,
                    // hence the order of subtraction.
                    axisLength = (int) (yAxis.ValueToPixelPosition(yAxis.Minimum) - yAxis.ValueToPixelPosition(yAxis.Maximum));
                    axisHeight = yAxis.Maximum - yAxis.Minimum;
                }

                if (axisLength > 0 && axisHeight > 0)
                {
                    // Use the grid's own interval if it is set, otherwise the axis interval; if
                    // both are automatic (NaN), every comparison below is false and nothing
                    // changes.
                    var axisInterval = Double.IsNaN(yAxis.MajorGrid.Interval) ? yAxis.Interval : yAxis.MajorGrid.Interval;
                    var gridsCount = axisHeight/axisInterval;

                    // For example, a 200-pixel axis allows 5 to 10 grid lines; a height of 100
                    // with interval 50 gives 2 lines, so the interval becomes 25.
                    var minGrids = axisLength/40.0;
                    var maxGrids = axisLength/20.0;

                    var newInterval = axisInterval;

                    if (gridsCount < minGrids)
                    {
                        newInterval = axisInterval/2;
                    }
                    if (gridsCount > maxGrids)
                    {
                        newInterval = axisInterval*2;
                    }

                    if (newInterval != axisInterval)
                    {
                        yAxis.Interval = newInterval;
                    }

                }
            }
        }

        private bool HaveNewXAxisParameters(XAxisLabelsParameters newParameters)
        {
            foreach (var lastParameters in lastXAxisParameters)
            {
                if (lastParameters.Equals(newParameters))
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Recalculates both axes on every repaint, using the layout the chart last drew.
        /// </summary>
        void CtrlGraphPreview_Paint(object sender, PaintEventArgs e)
        {
            RecalcXAxis();
            RecalcYAxis();
        }

        /// <summary>
        /// After a chart element paints, invalidate this control so that its Paint handler runs the
        /// axis recalculation again.
        /// </summary>
        void dundasChart_PostPaint(object sender, ChartPaintEventArgs chartPaintEventArgs)
        {
            if (sender is ChartElement)
            {
                Invalidate();
            }
        }

        /// <summary>
        /// A new size changes the pixel lengths, so the history is dropped and both axes are fitted
        /// again.
        /// </summary>
        private void CtrlGraphPreview_Resize(object sender, EventArgs e)
        {
            lastXAxisParameters.Clear();
            RecalcXAxis();
            RecalcYAxis();
        }

    }
}
