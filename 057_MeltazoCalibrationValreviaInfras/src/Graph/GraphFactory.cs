using System.Windows.Media;
using OxyPlot;
using OxyPlot.Annotations;
using OxyPlot.Axes;
using OxyPlot.Legends;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.AnalysisSpecs;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Graph
{
    /// <summary>
    /// Provides factory methods for creating graphing items.
    /// </summary>
    public class GraphFactory
    {
        /// <summary>
        /// These are read once, when the class is first used, so later changes to GraphStyle do not
        /// reach these colours.
        /// </summary>
        private static readonly OxyColor AxisCol = Convert(GraphStyle.GetInstance().StyleItems.AxesColour);
        private static readonly OxyColor MajGridCol = Convert(GraphStyle.GetInstance().StyleItems.MajGridColour);
        /// <summary>
        /// This is read from MajGridColour, so minor gridlines take the major gridline colour.
        /// </summary>
        private static readonly OxyColor MinGridCol = Convert(GraphStyle.GetInstance().StyleItems.MajGridColour);
        private static readonly OxyColor TextCol = Convert(GraphStyle.GetInstance().StyleItems.TextColour);

        /// <summary>
        /// CreatePlotPreview
        /// </summary>
        /// <param name="title">title</param>
        /// <returns></returns>
        public static PlotModel CreatePlotPreview(string title)
        {
            return new PlotModel
            {
                TitleFontWeight = 700,
                TitleFontSize = 12.0,
                Title = title,
                IsLegendVisible = false,
                PlotAreaBorderColor = AxisCol,
                TextColor = TextCol
            };
        }

        /// <summary>
        /// CreatePlot
        /// </summary>
        /// <param name="title">title</param>
        /// <returns>PlotModel</returns>
        public static PlotModel CreatePlot(string title)
        {
            var plot = new PlotModel
            {
                TitleFontWeight = 700,
                TitleFontSize = 12.0,
                Title = title,
                PlotAreaBorderColor = AxisCol,
                TextColor = TextCol
            };
            plot.Legend().LegendPlacement = LegendPlacement.Outside;
            return plot;
        }

        /// <summary>
        /// Creates a linearAxis of provided properties
        /// </summary>
        /// <param name="pos">AxisPosition</param>
        /// <param name="name">Name of axis</param>
        /// <param name="unit">unit of axis</param>
        /// <returns>LinearAxis</returns>
        public static LinearAxis CreateLinearAxis(AxisPosition pos, string name, string unit)
        {
            return new LinearAxis
            {
                Position = pos,
                Title = name,
                MajorGridlineStyle = LineStyle.Solid,
                TicklineColor = AxisCol,
                MajorGridlineColor = MajGridCol,
                MinimumPadding = 0.0001,
                MaximumPadding = 0.0001,
                MinorGridlineColor = MinGridCol,
                Unit = unit,
                ClipTitle = false
            };
        }

        /// <summary>
        /// Creates a LineSeries with the given title and an index which correlates with a colour of placosted
        /// </summary>
        /// <param name="title">title</param>
        /// <param name="index">index</param>
        /// <returns></returns>
        public static LonsbroughLineSeries CreateLineSeriesGeneral(string title, int index)
        {
            var colorIndex = index;
            // Indexes from the last palette position upward are clamped to the last colour, for
            // example index 12 with 10 colours uses index 9; negative indexes are not handled.
            if (colorIndex >= BrushPalette.ColourList.Count - 1) //if greater than index of last colour in palette then use last
                colorIndex = BrushPalette.ColourList.Count - 1;
            // The title argument is not used; the legend shows "Run " followed by the index.
            return new LonsbroughLineSeries("Run " + index)
            {
                Color = OxyColor.FromRgb(
                        BrushPalette.ColourList[colorIndex].R,
                        BrushPalette.ColourList[colorIndex].G,
                        BrushPalette.ColourList[colorIndex].B),
                MarkerType = MarkerType.Circle,
                MarkerStrokeThickness = 1,
                MarkerFill = OxyColor.FromRgb(
                        BrushPalette.ColourList[colorIndex].R,
                        BrushPalette.ColourList[colorIndex].G,
                        BrushPalette.ColourList[colorIndex].B),
                MarkerSize = 2
            };
        }

        /// <summary>
        /// Used in analysis overview
        /// </summary>
        /// <param name="col"></param>
        /// <param name="title"></param>
        /// <param name="unitSpecs"></param>
        /// <returns></returns>
        public static LonsbroughLineSeries CreateSimpleLineSeries(OxyColor col, string title, GraphUnitSpecs unitSpecs)
        {
            return new LonsbroughLineSeries(title, unitSpecs)
            {
                Color = col,
                MarkerType = MarkerType.Circle,
                MarkerStrokeThickness = 1,
                MarkerFill = col,
                MarkerSize = 1,
                XAxisKey = "X",
                YAxisKey = "Y"
            };
        }

        /// <summary>
        /// runIndex is used without clamping, so it must lie inside the palette or the lookup
        /// throws.
        /// </summary>
        public static LonsbroughLineSeries CreateSimpleLineSeries(int runIndex, string title, GraphUnitSpecs unitSpecs)
        {
            return new LonsbroughLineSeries(title, unitSpecs)
            {
                Color = OxyColor.FromArgb(BrushPalette.ColourList[runIndex].A, BrushPalette.ColourList[runIndex].R, BrushPalette.ColourList[runIndex].G, BrushPalette.ColourList[runIndex].B),
                MarkerType = MarkerType.Circle,
                MarkerStrokeThickness = 1,
                MarkerFill = OxyColor.FromArgb(BrushPalette.ColourList[runIndex].A, BrushPalette.ColourList[runIndex].R, BrushPalette.ColourList[runIndex].G, BrushPalette.ColourList[runIndex].B),
                MarkerSize = 1,
                XAxisKey = "X",
                YAxisKey = "Y"
            };
        }

        /// <summary>
        /// Creates an Area series
        /// </summary>
        /// <param name="title">Title</param>
        /// <param name="col">Fill colour</param>
        /// <param name="border">border colour</param>
        /// <param name="xAxisKey">xAxis</param>
        /// <param name="yAxisKey">yAxis</param>
        /// <param name="unitSpecs">unit specs for 2 axis</param>
        /// <param name="opacity">Alpha value defaulted to 120</param>
        /// <param name="dataFieldXKey">DataField used to find out which axis'value is hte constant in line generation when the series is a LineSeries</param>
        /// <returns>LonsbroughAreaSeries</returns>
        public static LonsbroughAreaSeries CreateAreaSeries(string title, OxyColor col, OxyColor border, string xAxisKey, string yAxisKey, GraphUnitSpecs unitSpecs, byte opacity = 120, string dataFieldXKey = null)
        {
            return new LonsbroughAreaSeries(title, unitSpecs)
            {
                Color = OxyColor.FromAColor(opacity, col),
                XAxisKey = xAxisKey,
                YAxisKey = yAxisKey,
                DataFieldX = dataFieldXKey,//this property is used to find which axis is the constant x axis when generation the data points for backwards up and down comp
                Border = border
            };
        }

        /// <summary>
        /// Creates a linear axis with padding
        /// </summary>
        /// <param name="pos">Axis position Bottom/Left</param>
        /// <param name="name">Axis name</param>
        /// <param name="unit">Unit as string</param>
        /// <returns></returns>
        public static Axis CreateLinearAxisPadded(AxisPosition pos, string name, string unit)
        {
            return new LinearAxis
            {
                Position = pos,
                Title = name,
                MajorGridlineStyle = LineStyle.Solid,
                TicklineColor = AxisCol,
                MinimumPadding = 0.2,
                MaximumPadding = 0.2,
                MajorGridlineColor = MajGridCol,
                MinorGridlineColor = MinGridCol,
                Unit = unit,
                ClipTitle = false
            };
        }


        /// <summary>
        /// Returns a vertical line annotation for the analysis viewmodel
        /// </summary>
        /// <param name="xPos">xposition in double</param>
        /// <param name="yAxisKey">yaxis key</param>
        /// <returns></returns>
        public static LineAnnotation GetZeroErrorLine(double xPos, string yAxisKey, string name = "")
        {
            return new LineAnnotation
            {
                StrokeThickness = 2,
                TextColor = OxyColors.Red,
                Text = name,
                X = xPos,
                YAxisKey = yAxisKey,
                Color = OxyColors.Yellow,
                Type = LineAnnotationType.Vertical
            };
        }

        /// <summary>
        /// Copies each channel directly, so the alpha is kept as it is.
        /// </summary>
        private static OxyColor Convert(Color color)
        {
            return OxyColor.FromArgb(color.A, color.R, color.G, color.B);
        }
    }
}
