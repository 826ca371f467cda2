/*
 * Pairs an OxyPlot marker type with an image path and has no behaviour.
 */
using System.Diagnostics.CodeAnalysis;
using OxyPlot;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Graph
{
    public struct MarkerImageSource
    {
        public MarkerType SeriesMarkerType;

        public string ImagePath { get; set; }
    }
}
