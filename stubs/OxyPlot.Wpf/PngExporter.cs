// Stand-in for OxyPlot.Wpf's PngExporter: writes a plot model to a PNG file, handing the drawing on to the served
// OxyPlot.SkiaSharp exporter (no WPF needed, so it runs under Mono).
using System.IO;

namespace OxyPlot.Wpf
{
    public static class PngExporter
    {
        /// <summary>Writes <paramref name="model"/> as a width x height PNG on the given background; resolution in dpi.</summary>
        public static void Export(PlotModel model, string fileName, int width, int height, OxyColor background, int resolution = 96)
        {
            using (var stream = File.Create(fileName))
                Export(model, stream, width, height, background, resolution);
        }

        internal static void Export(PlotModel model, Stream stream, int width, int height, OxyColor background, int resolution)
        {
            var previous = model.Background;
            if (!background.IsUndefined())
                model.Background = background;
            try
            {
                // The SkiaSharp exporter sizes in device-independent units and scales by Dpi / 96.
                var exporter = new OxyPlot.SkiaSharp.PngExporter { Width = width * 96 / resolution, Height = height * 96 / resolution, Dpi = resolution };
                exporter.Export(model, stream);
            }
            finally
            {
                model.Background = previous;
            }
        }
    }
}
