/*
 * A logic-free holder for graph rendering choices, such as colour mode, line size, grid, legend,
 * scale and marker style. GraphConfigurationService supplies the shared instance.
 */
using OxyPlot;
using OxyPlot.Axes;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Graph
{
    /// <summary>
    /// Contains all the details to render a graph in the depicted style.
    /// </summary>
    public class GraphConfigurationModel
    {
        public bool BwMode { get; set; }

        public int LineSize { get; set; }

        public bool ShowGrid { get; set; }

        public bool ShowLegend { get; set; }

        public bool ShowExponentialScale { get; set; }

        /// <summary>
        /// MarkerPropertyManipulator copies this value onto every series it applies styles to.
        /// </summary>
        public MarkerType MarkerStyle { get; set; }

        public AxisScale XAxisScale { get; set; }
        public AxisScale YAxisScale { get; set; }
        public AxisScaleMode XAxisScaleMode { get; set; }
        public AxisScaleMode YAxisScaleMode { get; set; }

        public GraphConfigurationModel()
        {
        }
    }
}
