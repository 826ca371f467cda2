/*
 * Backs the landing screen, with a command to load a test method and one to start a test in a
 * chosen measurement mode; the two straightness modes are listed as options. Choosing a mode
 * updates the shared test method, switches the laser, and announces the change on the aggregator.
 * It then navigates the main region to the layout view.
 */
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Prism.Regions;
using Meltazo.Calibration.Jalvifen.Api;
using Meltazo.Calibration.Jalvifen.Constants;
using Meltazo.Calibration.Jalvifen.Infrastructure;
using Meltazo.Calibration.Jalvifen.Models;
using Meltazo.Calibration.Jalvifen.Services;
using Meltazo.Calibration.Jalvifen.Views;
using Meltazo.Calibration.Jalvifen.Views.Commands;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Windows.Input;

namespace Meltazo.Calibration.Jalvifen.ViewModels
{
    public class LandingScreenViewModel : ViewModelBase
    {
        IRegionManager m_regionManager;
        ITestDocumentService m_testDocumentService;
        IEventAggregator m_eventAggregator;
        ILaserSystem m_laserSystem;

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "4")]
        public LandingScreenViewModel(LoadTestMethodCommand loadTestCommand, IRegionManager regionManager, IEventAggregator eventAggregator, ILaserSystem laserSystem, ITestDocumentService testDocumentService)
        {
            Guard.ArgumentNotNull(loadTestCommand, "loadTestCommand");
            Guard.ArgumentNotNull(regionManager, "regionManager");
            Guard.ArgumentNotNull(eventAggregator, "eventAggregator");
            Guard.ArgumentNotNull(laserSystem, "laserSystem");
            Guard.ArgumentNotNull(testDocumentService, "testDocumentService");
            LoadTestCommand = loadTestCommand;
            m_regionManager = regionManager;
            m_eventAggregator = eventAggregator;
            m_testDocumentService = testDocumentService;
            m_laserSystem = laserSystem;
            StraightnessOptions = new List<DisplayableMeasurementMode>();
            StraightnessOptions.Add(new DisplayableMeasurementMode() { Mode = MeasurementMode.StraightnessShort, DisplayableMode = Properties.Resources.Tooltip_StraightnessShort});
            StraightnessOptions.Add(new DisplayableMeasurementMode() { Mode = MeasurementMode.StraightnessLong, DisplayableMode = Properties.Resources.Tooltip_StraightnessLong });
            ChangeMeasurementModeCommand = new StrongRefDelegateCommand(HandleChangeMeasurementMode);
        }

        /// <summary>
        /// The parameter must be a boxed MeasurementMode; anything else, including null, throws
        /// InvalidOperationException.
        /// </summary>
        void HandleChangeMeasurementMode(object parameter)
        {
            if (!(parameter is MeasurementMode))
            {
                throw new System.InvalidOperationException();
            }

            var mode = (MeasurementMode)parameter;
            TestMethod tm = m_testDocumentService.TestMethod;
            tm.MeasurementMode = mode;
            // Straightness and MultiAxis modes get the longer averaging period 3.7007 and all
            // other modes get 0.4625. The period is set before TestMethodChangedEvent is
            // published, so subscribers see it.
            switch (mode)
            {
                case MeasurementMode.StraightnessShort:
                case MeasurementMode.StraightnessLong:
                case MeasurementMode.MultiAxis:
                    tm.AveragingPeriod = 3.7007;
                    break;
                default:
                    tm.AveragingPeriod = 0.4625;
                    break;
            }
            
            // The laser switches before the events go out, so handlers that read the laser's mode,
            // such as the sign-toggle check in DroViewModel, see the new mode.
            m_laserSystem.ChangeMeasurementMode(mode);
            m_eventAggregator.GetEvent<MeasurementModeChangedEvent>().Publish(mode);
            m_eventAggregator.GetEvent<TestMethodChangedEvent>().Publish(new TestMethodChangedEventArgs(tm));
            HandleNavigateToTestView();
        }

        /// <summary>
        /// ShowTestInfoEvent is published before navigating. LayoutViewModel handles it by
        /// expanding the test info and define-test panels.
        /// </summary>
        void HandleNavigateToTestView()
        {
            m_eventAggregator.GetEvent<ShowTestInfoEvent>().Publish(System.EventArgs.Empty);
            m_regionManager.RequestNavigate(RegionNames.MainRegion, "LayoutView");
        }

        [SuppressMessage("Microsoft.Design", "CA1002:DoNotExposeGenericLists")]
        public List<DisplayableMeasurementMode> StraightnessOptions { get; private set; }
        public ICommand LoadTestCommand { get; private set; }
        public ICommand ChangeMeasurementModeCommand { get; private set; }
    }
}
