/*
 * Supplies fixed preview chart values: five series colours, returned as the same array on every
 * call; a value range of minus to plus 1e27, outside which points are shown as missing; and a cap
 * of 50 observations.
 */
using System.Drawing;

namespace Magellan.Graph
{
    //Constants for Preview Chart control (not the same as Charting in Excel UI)
    public class GraphPreviewSettings : IGraphPreviewSettings
    {
        private readonly Color[] _seriesColors;

        public GraphPreviewSettings()
        {
            _seriesColors = new[] {Color.Crimson, Color.Blue, Color.Green, Color.Yellow, Color.Orange};
        }

        public Color[] SeriesColors
        {
            get { return _seriesColors; }
        }

        public double MinValue
        {
            get { return -1e27; }
        }

        public double MaxValue
        {
            get { return 1e27; }
        }

        public int MaxObservations
        {
            get { return 50; }
        }
    }
}
