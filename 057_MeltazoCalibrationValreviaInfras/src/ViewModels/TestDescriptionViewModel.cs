using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.Mvvm;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Unity.Utility;
using System;
using System.Windows.Input;
using Meltazo.Calibration.Valrevia.Infrastructure.EventHandlers;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Session;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels
{
    /// <summary>
    /// A View Model for Test Description on the Machine Details Page
    /// </summary>
    public class TestDescriptionViewModel : BindableBase
    {
        private DelegateCommand m_loadMachineViewCommand;

        /// <summary>
        /// Initializes a new instance of the TestDescriptionViewModel class.
        /// </summary>
        public TestDescriptionViewModel()
        {
            m_loadMachineViewCommand = new DelegateCommand(LoadMachine);
        }

        /// <summary>
        /// Initializes a new instance of the TestDescriptionViewModel class.
        /// </summary>
        /// <param name="test">Test to get details for</param>
        /// <param name="eventAggregator">Event aggregator</param>
        public TestDescriptionViewModel(ITestDocument test, IEventAggregator eventAggregator)
        {
            m_loadMachineViewCommand = new DelegateCommand(LoadMachine);

            // Subscribes before the guards run, so a null test throws only after the handler has
            // been registered.
            if (eventAggregator != null)
            {
                eventAggregator.GetEvent<SettingsChangedEvent>().Subscribe(OnSettingsChanged);
            }


            Guard.ArgumentNotNull(test, "test");
            // TargetInfo is read directly below, so a null value is rejected here.
            Guard.ArgumentNotNull(test.Method.TargetInfo, "test.Method.TargetInfo");

            TestName = test.Name;
            AxisName = "";
            foreach (IMachineAxis axis in test.AxesUnderTest.Axes)
            {
                // Each axis name is followed by a space, for example "X Y ". With no axes it stays
                // empty, so MachineShortName shows "-" for it.
                AxisName += axis.Name + " ";
            }
            // Without a machine, MachineName and SerialNumber stay null. Null is neither
            // string.Empty nor " ", so MachineShortName prints an empty segment instead of "-".
            if (test.AxesUnderTest.Machine != null)
            {
                MachineName = test.AxesUnderTest.Machine.Name;
                SerialNumber = test.AxesUnderTest.Machine.SerialNumber;
            }
            TestDate = test.Date;
            // Formatted once here and formatted again in OnSettingsChanged, because the date
            // format comes from settings.
            FormattedDate = TestDate.ToString(SettingsManager.Instance.DateTimeFormat);
            Operator = test.Result.Operator;
            NumberOfRuns = test.Method.TargetInfo.NumberOfRuns;
            NumberOfTargets = test.Method.TargetInfo.NumberOfTargets;
            Bidirectional = test.Method.TargetInfo.IsBidirectional;
            
        }

        #region Events

        /// <summary>
        /// This event is raised when the user has pressed the button to load the machine view.
        /// </summary>
        public event EventHandler<UniqueItemSelectedEventArgs> AggregateLoadMachineViewEvent;

        #endregion


        #region Properties

        /// <summary>
        /// Gets or sets the name of the Test.
        /// </summary>
        public string TestName { get; set; }

        /// <summary>
        /// Gets or sets the name of the Machine.
        /// </summary>
        public string MachineName { get; set; }

        /// <summary>
        /// Gets or sets the name of the Axis.
        /// </summary>
        public string AxisName{ get; set; }

        /// <summary>
        /// Gets or sets the Operator.
        /// </summary>
        public string Operator { get; set; }

        /// <summary>
        /// Gets or sets the Machine's serial number.
        /// </summary>
        public string SerialNumber { get; set; }

        /// <summary>
        /// Gets or sets the date of the test.
        /// </summary>
        public DateTime TestDate { get; set; }

        /// <summary>
        /// Gets or sets the formatted date.
        /// </summary>
        public string FormattedDate { get; set; }

        /// <summary>
        /// Gets or sets the number of targets in the test.
        /// </summary>
        public int NumberOfTargets { get; set; }

        /// <summary>
        /// Gets or sets the number of runs in the test.
        /// </summary>
        public int NumberOfRuns { get; set; }

        /// <summary>
        /// Sets if the test method was bidirectional or not
        /// </summary>
        public bool Bidirectional { private get; set; }

        /// <summary>
        /// Gets or sets the Test Session attached to this test
        /// </summary>
        public TestSession Session { get; set; }

        /// <summary>
        /// Gets the Run Direction type (Uni or Bi)
        /// </summary>
        public string RunDirectionType
        {
            get
            {
                if (Bidirectional)
                {
                    return "Bidir";
                }
                else
                {
                    return "Unidir";
                }
            }
        }

        /// <summary>
        /// Gets or sets the MachineId for use in the EditMachineViewCommand.
        /// </summary>
        public Guid MachineId { get; set; }

        /// <summary>
        /// Gets the strings combined as follows: "Machine: Name, Serial Number, Axis" with any empty strings represented by '-'.
        /// </summary>
        public string MachineShortName
        {
            get
            {
                // Example: "Machine: Lathe/123/X " or, with blanks, "Machine: -/-/-". Values that
                // are only a single space count as empty.
                string rtnvalue = LocalisedResourceService.Instance.GetSettingsCultureString("Machine") +": "; 
                if (MachineName != string.Empty && MachineName != " ")
                {
                    rtnvalue = rtnvalue + MachineName + "/";
                }
                else
                {
                    rtnvalue += "-/";
                }
                
                if (SerialNumber != string.Empty && SerialNumber != " ")
                {
                    rtnvalue = rtnvalue + SerialNumber + "/";
                }
                else
                {
                    rtnvalue += "-/";
                }

                if (AxisName != string.Empty && AxisName != " ")
                {
                    rtnvalue += AxisName;
                }
                else
                {
                    rtnvalue += "-";
                }

                return rtnvalue;
            }
        }

        /// <summary>
        /// Gets the Load Machine View in the ImportResults page
        /// </summary>
        public ICommand LoadMachineViewCommand
        {
            get
            {
                return m_loadMachineViewCommand;
            }
        }
        #endregion

        private void LoadMachine()
        {
            // Invoked with no null check, so a subscriber must be attached before the command
            // runs.
            AggregateLoadMachineViewEvent.Invoke(this, new UniqueItemSelectedEventArgs(MachineId));
        }

        private void OnSettingsChanged(SettingsModelPayload obj)
        {
            // Matches any key containing "Unit" or "Locale". Only FormattedDate is recomputed; the
            // other fields keep their constructor values.
            if (obj.SettingsKey.Contains("Unit") || obj.SettingsKey.Contains("Locale"))
            {
                FormattedDate = TestDate.ToString(SettingsManager.Instance.DateTimeFormat);
                OnPropertyChanged("Units");
                OnPropertyChanged(() => FormattedDate);
            }
        }
    }
}
