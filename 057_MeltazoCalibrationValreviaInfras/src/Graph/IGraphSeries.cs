using OxyPlot;
using OxyPlot.Series;
using Meltazo.Calibration.Valrevia.Infrastructure.Constants;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Graph
{
    /// <summary>
    /// Interface to allow access to graph series
    /// </summary>
    public interface IGraphSeries
    {
        /// <summary>
        /// Gets or sets the name.
        /// </summary>
        string Name { get; set; }

        /// <summary>
        /// Gets or sets the Colour.
        /// </summary>
        OxyColor Color { get; set; }

        /// <summary>
        /// Gets or sets the Border.
        /// </summary>
        OxyColor Border { get; set; }

        /// <summary>
        /// Gets or sets the MarkerFill.
        /// </summary>
        OxyColor MarkerFill { get; set; }

        /// <summary>
        /// Gets or sets the MarkerStroke.
        /// </summary>
        OxyColor MarkerStroke { get; set; }

        /// <summary>
        /// Gets or sets the LineStyle.
        /// </summary>
        LineStyle LineStyle { get; set; }

        /// <summary>
        /// Gets or sets the MarkerType.
        /// </summary>
        MarkerType MarkerType { get; set; }

        /// <summary>
        /// Gets or sets the TrackerFormatString.
        /// </summary>
        string TrackerFormatString { get; set; }

        /// <summary>
        /// Gets or sets the Size.
        /// </summary>
        int Size { get; set; }

        /// <summary>
        /// Gets or sets the MarkerSize.
        /// </summary>
        double MarkerSize { get; set; }

        /// <summary>
        /// Gets or sets the StrokeThickness.
        /// </summary>
        double StrokeThickness { get; set; }

        /// <summary>
        /// Gets or sets the MarkerStrokeThickness.
        /// </summary>
        double MarkerStrokeThickness { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether the series is visible.
        /// </summary>
        bool Visible { get; set; }

        /// <summary>
        /// Gets or sets the GraphDirectionSense.
        /// </summary>
        GraphDirectionSense Direction { get; set; }

        /// <summary>
        /// The AddToPlot Method.
        /// </summary>
        /// <param name="plot">Adds the series to the plot</param>
        void AddToPlot(PlotModel plot);

        /// <summary>
        /// The RemoveColour Method.
        /// </summary>
        void RemoveColour();

        /// <summary>
        /// The RestoreColour Method.
        /// </summary>
        void RestoreColour();
    }
}
