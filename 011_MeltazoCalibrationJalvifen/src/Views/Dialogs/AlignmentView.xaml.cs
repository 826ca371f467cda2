using Meltazo.Calibration.Jalvifen.Infrastructure;
using Meltazo.Calibration.Jalvifen.ViewModels;
using Microsoft.Practices.Prism.PubSubEvents;
using System;

namespace Meltazo.Calibration.Jalvifen.Views.Dialogs
{
    /// <summary>
    /// Laser alignment window: signal strength and reading; closing it tells the readout.
    /// </summary>
    public partial class AlignmentView
    {
        public AlignmentView(DroViewModel viewModel, IEventAggregator eventAggregator)
        {
            InitializeComponent();
            DataContext = viewModel;
            Closed += (s, e) => eventAggregator.GetEvent<AlignmentViewClosedEvent>().Publish(EventArgs.Empty);
        }
    }
}
