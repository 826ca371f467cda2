using System;
using System.Collections.Generic;

namespace Vallerix.Cmm.Support.Forms
{
    /// <summary>
    /// The model behind a LineChartControl: its titles and the axes X, Y1 and Y2.
    /// </summary>
    public class LineChart : IDisposable
    {
        private readonly Dictionary<string, ChartAxis> axes = new Dictionary<string, ChartAxis>();

        public LineChart()
        {
            foreach (string n in new[] { "X", "Y1", "Y2" }) axes.Add(n, new ChartAxis(n));
        }

        public Dictionary<string, ChartAxis> Axes { get { return axes; } }
        public string Title { get; set; }
        public string SubTitle { get; set; }
        public string Footnote { get; set; }

        public void Dispose()
        {
            foreach (ChartAxis a in axes.Values)
                foreach (string n in new List<string>(a.Keys)) a.RemoveSeries(n);
        }
    }

    /// <summary>
    /// The drawing surface of a LineChartControl.
    /// </summary>
    public class ChartPanel : System.Windows.Forms.Panel
    {
        public ChartPanel()
        {
            DoubleBuffered = true;
            ResizeRedraw = true;
        }
    }

    /// <summary>
    /// What a legend reads from the chart that owns it: the graph's lower-left and upper-right corners in pixels.
    /// </summary>
    public interface IChartControl
    {
        System.Drawing.PointF GraphOrigin { get; }
        System.Drawing.PointF GraphExtent { get; }
    }

    public enum LegendPosition { North, NE, East, SE, South, SW, West, NW, Bottom = South }
}
