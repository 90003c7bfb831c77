/*
 * Read-only preview limits: series colours, value range and observation cap.
 */
using System.Drawing;

namespace Magellan.Graph
{
    public interface IGraphPreviewSettings
    {
        Color[] SeriesColors { get; }
        double MinValue { get; }
        double MaxValue { get; }
        int MaxObservations { get; }
    }
}
