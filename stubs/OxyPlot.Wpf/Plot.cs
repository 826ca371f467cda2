// Stand-in for OxyPlot.Wpf's Plot control: shows its Model as a picture drawn by the served OxyPlot.SkiaSharp
// renderer, and saves it with SaveBitmap; plus the ToOxyColor conversions from WPF colours and brushes.
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Imaging;

namespace OxyPlot.Wpf
{
    public class Plot : Control
    {
        public static readonly DependencyProperty ModelProperty =
            DependencyProperty.Register("Model", typeof(PlotModel), typeof(Plot), new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.AffectsRender));

        public PlotModel Model
        {
            get { return (PlotModel)GetValue(ModelProperty); }
            set { SetValue(ModelProperty, value); }
        }

        /// <summary>Saves the plot as PNG; a size of 0 takes the control's size, a null background the model's own.</summary>
        public void SaveBitmap(string fileName, int width, int height, Brush background)
        {
            if (width <= 0)
                width = (int)ActualWidth;
            if (height <= 0)
                height = (int)ActualHeight;
            PngExporter.Export(Model, fileName, width, height, background == null ? OxyColors.Undefined : background.ToOxyColor());
        }

        protected override void OnRender(DrawingContext drawingContext)
        {
            base.OnRender(drawingContext);
            int width = (int)ActualWidth, height = (int)ActualHeight;
            if (Model == null || width <= 0 || height <= 0)
                return;
            var image = new BitmapImage();
            using (var stream = new MemoryStream())
            {
                PngExporter.Export(Model, stream, width, height, OxyColors.Undefined, 96);
                stream.Position = 0;
                image.BeginInit();
                image.CacheOption = BitmapCacheOption.OnLoad;
                image.StreamSource = stream;
                image.EndInit();
            }
            drawingContext.DrawImage(image, new Rect(0, 0, width, height));
        }
    }

    public static class ConverterExtensions
    {
        public static OxyColor ToOxyColor(this Color color)
        {
            return OxyColor.FromArgb(color.A, color.R, color.G, color.B);
        }

        /// <summary>The colour of a solid brush; other brushes have none.</summary>
        public static OxyColor ToOxyColor(this Brush brush)
        {
            var solid = brush as SolidColorBrush;
            return solid == null ? OxyColors.Undefined : solid.Color.ToOxyColor();
        }
    }
}
