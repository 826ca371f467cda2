/*
 * Lets the user open test method selection: it navigates the main region to the selection view,
 * then publishes LoadTestMethodsRequestedEvent to ask for the list of available methods. The
 * navigation request is made before that event is published. A running-test flag blocks execution.
 * It is set by the TestStartedEvent handler and cleared by the TestEndedEvent handler, and each
 * handler then raises CanExecuteChanged so bound buttons update.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Windows.Input;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Prism.Regions;
using Meltazo.Calibration.Jalvifen.Infrastructure;

using Meltazo.Calibration.Jalvifen.Annotations;
using Meltazo.Calibration.Jalvifen.Constants;

namespace Meltazo.Calibration.Jalvifen.Views.Commands
{
    // code for loading test method

    public class LoadTestMethodCommand : ICommand
    {
        readonly IRegionManager m_regionManager;
        readonly IEventAggregator m_eventAggregator;
        /// <summary>
        /// True from a TestStartedEvent until the next TestEndedEvent. It is read only by
        /// CanExecute.
        /// </summary>
        bool m_testRunning;

        /// <summary>
        /// The empty default handler lets the test handlers raise this without a null check.
        /// </summary>
        public event EventHandler CanExecuteChanged=(a, b) => { };


        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "1")]
        public LoadTestMethodCommand([NotNull] IRegionManager regionManager, [NotNull] IEventAggregator eventAggregator)
        {
            Guard.ArgumentNotNull(regionManager, "regionManager");
            Guard.ArgumentNotNull(eventAggregator, "eventAggregator");
            m_regionManager = regionManager;
            m_eventAggregator = eventAggregator;
            // Starting false keeps the command enabled until a test is reported as started.
            m_testRunning = false;


            m_eventAggregator.GetEvent<TestStartedEvent>()
                .Subscribe(HandleTestStarted); //subscribe to test events to check avalibility of button
            m_eventAggregator.GetEvent<TestEndedEvent>()
                .Subscribe(HandleTestEnded);
        }
        

        void HandleTestEnded([NotNull] EventArgs obj)
        {
            m_testRunning = false;
            // The flag is changed before notifying, so the re-query that follows returns the
            // updated result.
            CanExecuteChanged(null, EventArgs.Empty);
        }

        void HandleTestStarted([NotNull] EventArgs obj)
        {
            m_testRunning = true;
            CanExecuteChanged(null, EventArgs.Empty);
        }

        /// <summary>
        /// The parameter is ignored, and the result depends only on the test flag.
        /// </summary>
        public bool CanExecute([NotNull] object parameter)
        {
            return (!m_testRunning);
        }

        public void Execute(object parameter)
        {
            //Navigate to the Test Method Selection View
            m_regionManager.RequestNavigate(RegionNames.MainRegion, "TestMethodSelectionView");
            //Get the list of available test methods
            m_eventAggregator.GetEvent<LoadTestMethodsRequestedEvent>().Publish(EventArgs.Empty);
        }
    }
}
