using Meltazo.Calibration.Jalvifen.ViewModels.XM60;
using System;
using System.Windows.Media.Animation;
using System.Windows.Controls;
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Jalvifen.Views.XM60
{
    /// <summary>
    /// Interaction logic for XM60StatusView.xaml
    /// </summary>
    public partial class XM60StatusView : UserControl
    {
        /// <summary>
        /// This methods initializes an instance of this class 
        /// </summary>
        /// <param name="viewModel">The view model for this instance</param>
        public XM60StatusView(XM60ViewModel viewModel)
        {
            this.InitializeComponent();
            this.DataContext = viewModel;
        }

        private void RotationStoryboardCompleted(object sender, EventArgs e)
        {
            // The storyboard restarts itself on every completion until the view model reports
            // synchronization, so the rotation keeps playing while the instrument is
            // unsynchronized and stops after the first pass once it is.
            var model = (XM60ViewModel)this.DataContext;
            // The completed event's sender is the clock group running the storyboard, and its
            // Timeline is that storyboard, which is why this cast holds.
            Storyboard sb = (Storyboard)((System.Windows.Media.Animation.ClockGroup)sender).Timeline;
            if (!model.IsSynchronized)
            {
                sb.Begin();
            }
        }
    }
}
