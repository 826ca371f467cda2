using Meltazo.Calibration.Jalvifen.Services;
using System;
using System.Windows;
using System.Windows.Controls;

namespace Meltazo.Calibration.Jalvifen.Views.Dialogs
{
    /// <summary>
    /// Asks which machine axis the part program is for.
    /// </summary>
    public partial class AxisSelectionDialog
    {
        public AxisSelectionDialog()
        {
            InitializeComponent();
        }

        /// <summary>The chosen axis; Cancel when the window is closed without a choice.</summary>
        public AxisSelectionResult Result { get; private set; }

        private void Axis_Click(object sender, RoutedEventArgs e)
        {
            Result = (AxisSelectionResult)Enum.Parse(typeof(AxisSelectionResult), (string)((Button)sender).Tag);
            DialogResult = true;
        }
    }
}
