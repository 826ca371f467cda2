/*
 * Navigates the main region to the landing screen view, and blocks that while a test is running.
 * The constructor subscribes to the test started and test ended events, and each one sets the
 * running flag. The flag's setter raises CanExecuteChanged so bound controls query CanExecute
 * again, and CanExecute returns the flag negated. Until the first TestStartedEvent arrives, the
 * flag is false and the command is enabled.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Windows.Input;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Prism.Regions;
using Meltazo.Calibration.Jalvifen.Annotations;
using Meltazo.Calibration.Jalvifen.Constants;
using Meltazo.Calibration.Jalvifen.Infrastructure;

namespace Meltazo.Calibration.Jalvifen.Views.Commands
{
    //code for home button command
    public class HomeCommand : ICommand
    {
        readonly IRegionManager m_regionManager;
        readonly IEventAggregator m_eventAggregator;
        bool m_TestRunning;
        bool TestRunning
        {
            get { return m_TestRunning; }
            set
            {
                // The flag is stored before the event is raised, so any handler that calls
                // CanExecute sees the new value.
                m_TestRunning = value;
                // This is raised on every set, even when the value is unchanged.
                CanExecuteChanged(null, EventArgs.Empty);
            }
        }
        /// <summary>
        /// It starts with an empty handler, so raising it never needs a null check, even with no
        /// subscribers.
        /// </summary>
        public event EventHandler CanExecuteChanged=(a , b) => { };

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "1")]
        public HomeCommand([NotNull] IRegionManager regionManager, [NotNull] IEventAggregator eventAggregator)
        {
            Guard.ArgumentNotNull(regionManager, "regionManager");
            Guard.ArgumentNotNull(eventAggregator, "eventAggregator");
            m_regionManager = regionManager;
            m_eventAggregator = eventAggregator;

            // The payload is ignored. Only the arrival of each event matters, and a second started
            // event without an ended event between them leaves the flag true.
            m_eventAggregator.GetEvent<TestStartedEvent>().Subscribe(x => { TestRunning = true;}); 
            m_eventAggregator.GetEvent<TestEndedEvent>().Subscribe(x => { TestRunning = false; }); 
        }

        public bool CanExecute(object parameter)
        {
            return !TestRunning;
        }

        public void Execute(object parameter)
        {
            // The view name must match the name the landing screen view is registered under in the
            // main region.
            m_regionManager.RequestNavigate(RegionNames.MainRegion, "LandingScreenView");
        }
    }
}
