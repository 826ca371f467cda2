/*
 * Exposes the operator, title and notes of the current test document for editing, and tracks
 * whether a test is running. The text properties read and write straight through to the document
 * service's TestInfo object, with no local copy and no change notification. TestRunning is flipped
 * by the test started and ended events subscribed in the constructor, and raises a notification
 * the view can bind to.
 */
namespace Meltazo.Calibration.Jalvifen.ViewModels
{
    using Infrastructure;
    using Microsoft.Practices.Prism.PubSubEvents;
    using Services;
    using System;
    using System.Diagnostics.CodeAnalysis;

    /// <summary>
    /// The View Model for the Test Entry View.
    /// </summary>
    public class TestInfoViewModel : ViewModelBase
    {
        #region Fields

        private ITestDocumentService m_testDocumentService;
        private bool m_testRunning;

        #endregion

        #region Properties

        /// <summary>
        /// Each get or set reads the service's TestInfo at that moment. These text properties keep
        /// no value of their own.
        /// </summary>
        public string Operator
        {
            get
            {
                return m_testDocumentService.TestInfo.Operator;
            }

            set
            {
                m_testDocumentService.TestInfo.Operator = value;
            }
        }

        public string TestTitle
        {
            get
            {
                return m_testDocumentService.TestInfo.TestTitle;
            }

            set
            {
                m_testDocumentService.TestInfo.TestTitle = value;
            }
        }

        public string TestNotes
        {
            get
            {
                return m_testDocumentService.TestInfo.TestNotes;
            }

            set
            {
                m_testDocumentService.TestInfo.TestNotes = value;
            }
        }
        #endregion

        /// <summary>
        /// Initializes a new instance of the <see cref="TestInfoViewModel"/> class.
        /// </summary>
        /// <param name="testDocumentService">The test document service.</param>
        /// <param name="eventAggregator">The event aggregator.</param>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId="1")]
        public TestInfoViewModel(ITestDocumentService testDocumentService, IEventAggregator eventAggregator)
        {
            Guard.ArgumentNotNull(testDocumentService, "testDocumentService");
            Guard.ArgumentNotNull(eventAggregator, "eventAggregator");

            m_testDocumentService = testDocumentService;

            // The aggregator is used only for these two subscriptions and is not stored.
            eventAggregator.GetEvent<TestStartedEvent>().Subscribe(HandleTestStarted);
            eventAggregator.GetEvent<TestEndedEvent>().Subscribe(HandleTestEnded);
        }

        #region Private Functions

        /// <summary>
        /// Handles the test ended event.
        /// </summary>
        /// <param name="obj">The arguements.</param>
        private void HandleTestEnded(EventArgs obj)
        {
            // Goes through the property rather than the field so the view is notified.
            TestRunning = false;
        }

        /// <summary>
        /// Handles the test started event.
        /// </summary>
        /// <param name="obj">The arguments.</param>
        private void HandleTestStarted(EventArgs obj)
        {
            TestRunning = true;
        }

        #endregion

        /// <summary>
        /// Set only by the event handlers above or by external callers. Every assignment raises a
        /// change notification, even when the value is unchanged.
        /// </summary>
        public bool TestRunning
        {
            get { return m_testRunning; }
            set
            {
                m_testRunning = value;
                RaisePropertyChanged("TestRunning");
            }
        }
    }
}
