using System.Collections.Generic;
using System.Linq;
using System.Windows.Media;
using OxyPlot;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Graph
{
    /// <summary>
    /// The colours given to the runs/series of a graph, in order, as WPF colours, brushes and
    /// OxyPlot colours, and a grey palette for black and white output.
    /// </summary>
    public static class BrushPalette
    {
        /// <summary>The series colours, in order.</summary>
        public static readonly IList<Color> ColourList = new List<Color>
        {
            Colors.Blue, Colors.Red, Colors.Green, Colors.DarkOrange, Colors.Purple,
            Colors.Teal, Colors.Magenta, Colors.Brown, Colors.Olive, Colors.Navy, Colors.Black
        }.AsReadOnly();

        /// <summary>The series colours as brushes.</summary>
        public static IList<Brush> BrushList
        {
            get { return ColourList.Select(c => (Brush)new SolidColorBrush(c)).ToList(); }
        }

        /// <summary>The series colours as OxyPlot colours.</summary>
        public static IList<OxyColor> OxyColourPalette
        {
            get { return ColourList.Select(Convert).ToList(); }
        }

        /// <summary>Grey shades for black and white graphs.</summary>
        public static IList<OxyColor> OxyBlackAndWhitePalette
        {
            get { return new[] { 0, 96, 160, 64, 128, 192 }.Select(g => OxyColor.FromRgb((byte)g, (byte)g, (byte)g)).ToList(); }
        }

        /// <summary>Converts a WPF colour to an OxyPlot colour.</summary>
        public static OxyColor Convert(Color colour)
        {
            return OxyColor.FromArgb(colour.A, colour.R, colour.G, colour.B);
        }
    }
}
