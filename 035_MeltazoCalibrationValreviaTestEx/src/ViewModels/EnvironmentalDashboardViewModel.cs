/*
 * Builds a preview view model for each environmental channel of a test document and exposes them
 * as a two-column collection view. Channels are visited in the order of the test document's
 * channel dictionary. Once a material-temperature channel has been added, any later
 * material-temperature channels are skipped. Each preview's analysis requests are forwarded
 * through this class's own event, so subscribers need to attach only here.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Data;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Unity.Utility;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.EventHandlers;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Test;

namespace Meltazo.Calibration.Valrevia.TestExplorer.ViewModels
{
    public class EnvironmentalDashboardViewModel
    {
        public EnvironmentalDashboardViewModel(AnalysisTestDocument test, IEventAggregator eventAggregator, IStringService stringService)
        {
            // Only test is checked here, and a null eventAggregator or stringService is handed on
            // to each preview.
            Guard.ArgumentNotNull(test, "test");

            List<EnvironmentSensorPreviewViewModel> dashboards = new List<EnvironmentSensorPreviewViewModel>();
            // This flag is set only after a material-temperature channel is added, so the first
            // such channel is kept.
            bool foundTemperatureChannel = false;
            foreach (System.Collections.Generic.KeyValuePair<string,Model.Library.ChannelInfo> c in test.TestDoc.Channels)
            {
                if (ChannelLibrary.IsEnvironmentalChannel(c.Value))
                {
                    if (foundTemperatureChannel && EnvironmentSensorPreviewViewModel.IsMaterialTemperatureChannel(c.Key))
                        continue;

                    EnvironmentSensorPreviewViewModel vm = new EnvironmentSensorPreviewViewModel(test, c.Key, eventAggregator, stringService);
                    vm.FireAnalysisEvent += ViewModel_FireAnalysisEvent;
                    dashboards.Add(vm);

                    if (EnvironmentSensorPreviewViewModel.IsMaterialTemperatureChannel(c.Key))
                        foundTemperatureChannel = true;
                }
            }
            NumColumns = 2;
            Dashboards = new ListCollectionView(dashboards);
        }

        public event EventHandler<UniqueItemSelectedEventArgs> FireAnalysisEvent;

        public ICollectionView Dashboards { get; set; }
        public int NumColumns { get; set; }
        public TestDescriptionViewModel TestDescription { get; set; }

        /// <summary>
        /// Re-raises the event with the original sender, so handlers can see which preview fired
        /// it.
        /// </summary>
        private void ViewModel_FireAnalysisEvent(object sender, UniqueItemSelectedEventArgs e)
        {
            if (FireAnalysisEvent != null)
                FireAnalysisEvent(sender, e);
        }
    }
}
