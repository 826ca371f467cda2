/*
 * Holds the expanded or collapsed state of the layout's panels, each raising a change notification
 * when set. The device monitor starts expanded and re-expands on DeviceChangedEvent.
 * ShowTestInfoEvent expands the test info and define-test panels, and TestStartedEvent collapses
 * both define panels.
 */
using Microsoft.Practices.Prism.PubSubEvents;
using Meltazo.Calibration.Jalvifen.Infrastructure;
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Jalvifen.ViewModels
{
    public class LayoutViewModel : ViewModelBase
    {
        IEventAggregator m_eventAggregator;
        bool m_expandDeviceMonitor;
        bool m_expandDefineTest;
        bool m_expandTestInfo;
        bool m_expandDefinePartProgramTest;

        public bool ExpandDeviceMonitor
        {
            get { return m_expandDeviceMonitor; }
            set
            {
                m_expandDeviceMonitor = value;
                RaisePropertyChanged("ExpandDeviceMonitor");
            }
        }

        public bool ExpandDefineTest
        {
            get { return m_expandDefineTest; }
            set
            {
                m_expandDefineTest = value;
                RaisePropertyChanged("ExpandDefineTest");
            }
        }

        public bool ExpandTestInfo
        {
            get { return m_expandTestInfo; }
            set
            {
                m_expandTestInfo = value;
                RaisePropertyChanged("ExpandTestInfo");
            }
        }
        public bool ExpandDefinePartProgramTest
        {
            get { return m_expandDefinePartProgramTest; }
            set
            {
                m_expandDefinePartProgramTest = value;
                RaisePropertyChanged("ExpandDefinePartProgramTest");
            }
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public LayoutViewModel(IEventAggregator eventAggregator)
        {
            Guard.ArgumentNotNull(eventAggregator, "eventAggregator");
            m_eventAggregator = eventAggregator;
            m_eventAggregator.GetEvent<DeviceChangedEvent>().Subscribe(HandleDeviceChangedEvent);
            m_eventAggregator.GetEvent<TestStartedEvent>().Subscribe(HandleTestStartedEvent);
            eventAggregator.GetEvent<ShowTestInfoEvent>().Subscribe(HandleShowTestInfo);
            // Set through the field, so no change notification is raised during construction.
            m_expandDeviceMonitor = true;
        }

        /// <summary>
        /// Only collapses the panels; nothing in this class re-expands them when a test ends.
        /// </summary>
        void HandleTestStartedEvent(System.EventArgs obj)
        {
            ExpandDefineTest = false;
            ExpandDefinePartProgramTest = false;
        }

        void HandleDeviceChangedEvent(System.EventArgs obj)
        {
            ExpandDeviceMonitor = true;
        }

        /// <summary>
        /// LandingScreenViewModel publishes this just before navigating to LayoutView.
        /// </summary>
        void HandleShowTestInfo(System.EventArgs obj)
        {
            ExpandTestInfo = true;
            ExpandDefineTest = true;
        }
    }
}
