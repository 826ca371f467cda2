using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using Meltazo.Calibration.Jalvifen.Constants;
using Meltazo.Calibration.Jalvifen.Infrastructure;
using Meltazo.Calibration.Jalvifen.Models.Navigation;
using Meltazo.Calibration.Jalvifen.Properties;
using Meltazo.Calibration.Jalvifen.Views.Commands;
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Runtime.CompilerServices;

namespace Meltazo.Calibration.Jalvifen.Models
{
    /// <summary>
    /// This helper helps navigate throughout the test flow.
    /// </summary>
    public abstract class BaseNavigationHelper : INavigate, INotifyPropertyChanged
    {
        private IRegionManager m_regionManager;

        private IEventAggregator m_eventAggregator;

        private string m_currentState;

        private ObservableCollection<NavigationCommand> m_commands;

        private CanNavigateToCaptureCommand m_canNavigateToCaptureCommand;

        public event PropertyChangedEventHandler PropertyChanged = ( a,
            b ) => { };

        public string CurrentState
        {
            get
            {
                return m_currentState;
            }

            set
            {
                m_currentState = value;
                RaisePropertyChanged( "CurrentState" );
            }
        }

        /// <summary>
        /// Gets or sets the region manager.
        /// </summary>
        /// <value>
        /// The region manager.
        /// </value>
        protected IRegionManager RegionManager
        {
            get
            {
                return m_regionManager;
            }

            private set
            {
                m_regionManager = value;
            }
        }

        /// <summary>
        /// Gets or sets the commands.
        /// </summary>
        /// <value>
        /// The commands.
        /// </value>
        public ObservableCollection<NavigationCommand> Commands
        {
            get
            {
                return m_commands;
            }

            private set
            {
                m_commands = value;
                RaisePropertyChanged( "Commands" );
            }
        }

        protected void SetCommands( System.Collections.ObjectModel.ObservableCollection<NavigationCommand> commands )
        {
            Commands = commands;
        }

        /// <summary>
        /// Gets a value indicating whether this
        /// <see cref="BaseNavigationHelper"/> is a test running.
        /// </summary>
        /// <value>
        /// <c>true</c> if test running; otherwise, <c>false</c>.
        /// </value>
        public bool IsTestRunning { get; private set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="BaseNavigationHelper"/> class.
        /// </summary>
        /// <param name="container">The container.</param>
        /// <param name="regionManager">The region manager.</param>
        /// <param name="eventAggregator">The event aggregator.</param>
        /// <param name="canNavigateToCapture">The can navigate to capture command.</param>
        [System.Diagnostics.CodeAnalysis.SuppressMessage( "Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors" )]
        [System.Diagnostics.CodeAnalysis.SuppressMessage( "Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "2" )]
        protected BaseNavigationHelper( IUnityContainer container,
            IRegionManager regionManager,
            IEventAggregator eventAggregator,
            CanNavigateToCaptureCommand canNavigateToCapture )
        {
            // All four dependencies are checked, but the container is used only for this check.
            Guard.ArgumentNotNull( container );
            Guard.ArgumentNotNull( regionManager );
            Guard.ArgumentNotNull( eventAggregator );
            Guard.ArgumentNotNull( canNavigateToCapture );
            RegionManager = regionManager;
            this.m_eventAggregator = eventAggregator;
            m_canNavigateToCaptureCommand = canNavigateToCapture;

            this.IsTestRunning = false;
            // Starts in DEFINE before any command exists; the first command executed below
            // confirms that state.
            CurrentState = "DEFINE";

            // Commands must exist before the subscriptions and the Execute call below, which read
            // Commands.First().
            PopulateBaseCommands();

            this.m_eventAggregator.GetEvent<MeasurementModeChangedEvent>().Subscribe( HandleMeasurementModeChanged );

            this.m_eventAggregator.GetEvent<TestStartedEvent>()
                            .Subscribe( x => { IsTestRunning = true; } );
            this.m_eventAggregator.GetEvent<TestEndedEvent>()
                .Subscribe( x => { IsTestRunning = false; } );

            // Runs the lowest-index command, DEFINE at 200, so the define view is loaded on
            // construction.
            Commands.First().Command.Execute( null );
        }

        /// <summary>
        /// Populates the base commands.
        /// </summary>
        private void PopulateBaseCommands()
        {
            this.Commands = new ObservableCollection<NavigationCommand>();
            this.Commands.Add( new NavigationCommand( new StrongRefDelegateCommand( HandleNavigateToDefineTest ), "DEFINE", Meltazo.Calibration.Jalvifen.Properties.Resources.Navigation_DefineTest, 200, "DEFINE" ) );
            // Only the capture command has a can-execute check, which is delegated to the injected
            // CanNavigateToCaptureCommand.
            this.Commands.Add( new NavigationCommand( new StrongRefDelegateCommand( HandleNavigateToDataCapture, CanNavigateToCapture ), "CAPTURE", Meltazo.Calibration.Jalvifen.Properties.Resources.Navigation_DataCapture, 300, "CAPTURE" ) );

            // Ordering by Index keeps DEFINE first, which the constructor and the mode-change
            // handler depend on.
            Commands = new ObservableCollection<NavigationCommand>( Commands.OrderBy( x => x.Index ).ToList() );
        }

        /// <summary>
        /// Checks the alignment.
        /// Once we have navigated into the capture states we must not allow the user to leave and re-enter
        /// if there has been an alignment event.
        /// This is so that we don't need to deal with the awkward situation of saving measurements against alignemnt and 
        /// potential time changes.
        /// </summary>
        /// <returns></returns>
        internal abstract bool CheckAlignment();

        /// <summary>
        /// Determines whether this instance can navigate to capture.
        /// </summary>
        /// <returns>
        /// <c>true</c> if this instance can navigate to capture; otherwise, <c>false</c>.
        /// </returns>
        protected bool CanNavigateToCapture()
        {
            return m_canNavigateToCaptureCommand.Evaluate();
        }

        /// <summary>
        /// Handles the measurement mode changed.
        /// </summary>
        /// <param name="measurementMode">The measurement mode.</param>
        private void HandleMeasurementModeChanged( MeasurementMode measurementMode )
        {
            // Any change of measurement mode sends the user back to the first command, which is
            // DEFINE.
            this.Commands.First().Command.Execute( null );
        }

        /// <summary>
        /// Handles the navigate to define test.
        /// </summary>
        protected virtual void HandleNavigateToDefineTest()
        {
            RegionManager.RequestNavigate( RegionNames.TestFlowContentRegion, "TestLayoutView" );
            CurrentState = "DEFINE";
        }

        /// <summary>
        /// Handles the navigate to data capture.
        /// </summary>
        protected virtual void HandleNavigateToDataCapture()
        {
            RegionManager.RequestNavigate( RegionNames.TestFlowContentRegion, "DataCaptureView" );
            CurrentState = "CAPTURE";
        }

        /// <summary>
        /// Determines whether this instance can navigate to the specified state name.
        /// </summary>
        /// <param name="stateName">Name of the state.</param>
        /// <returns></returns>
        public bool CanNavigateTo( string stateName )
        {
            // An unknown state name leaves FirstOrDefault returning null, so this throws
            // NullReferenceException.
            return this.Commands.Where( x => x.Name == stateName ).FirstOrDefault().Command.CanExecute( null );
        }

        /// <summary>
        /// Navigates to the state specified by the state name.
        /// </summary>
        /// <param name="stateName">Name of the state.</param>
        public void NavigateTo( string stateName )
        {
            // An unknown state name throws NullReferenceException, as in CanNavigateTo.
            this.Commands.Where( x => x.Name == stateName ).FirstOrDefault().Command.Execute( null );
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage( "Microsoft.Design", "CA1030:UseEventsWhereAppropriate" )]
        [System.Diagnostics.CodeAnalysis.SuppressMessage( "Microsoft.Design", "CA1026:DefaultParametersShouldNotBeUsed" )]
        protected void RaisePropertyChanged( [CallerMemberName] string method = "" )
        {
            PropertyChanged( this, new PropertyChangedEventArgs( method ) );
        }
    }
}
