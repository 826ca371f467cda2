using System.CodeDom.Compiler;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Media.Effects;
using Meltazo.Calibration.Jalvifen.ViewModels;

namespace Meltazo.Calibration.Jalvifen
{
    /// <summary>
    ///     Interaction logic for MainWindow.xaml
    /// </summary>
    public partial class MainWindow
    {
        /// <summary>
        ///     Initializes a new instance of the <see cref="MainWindow" /> class.
        /// </summary>
        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")]
        public MainWindow(ApplicationViewModel viewModel)
        {
            // InitializeComponent must run first, because BETAWatermark is null until the XAML has
            // loaded.
            InitializeComponent();

            // Set up view model
            DataContext = viewModel;

            // The watermark is always hidden but keeps its layout space, since Hidden still takes
            // up room where Collapsed would not.
            BETAWatermark.Visibility = Visibility.Hidden;
        }
    }
}
