using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows;
using System.Windows.Data;
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.PubSubEvents;
using Meltazo.Calibration.Jalvifen.Infrastructure;
using Meltazo.Calibration.Jalvifen.Models;
using Meltazo.Calibration.Jalvifen.Properties;
using Meltazo.Calibration.Jalvifen.Services;
using Meltazo.Calibration.Jalvifen.Views.Commands;
using Meltazo.Calibration.UnitService.Interface;
using Meltazo.Tamhini.Client.PartProgramService;

namespace Meltazo.Calibration.Jalvifen.ViewModels
{
    /// <summary>
    ///   The view model that captures the input and output of the re-used part program generation UI service.
    /// </summary>
    public class PartProgramViewModel : ErrorHandledViewModelBase
    {
        /// <summary>
        ///   The event aggregator used to communicate locale changes and dwell updates to.
        /// </summary>
        private readonly IEventAggregator m_eventAggregator;

        /// <summary>
        ///   Service that generates part programs for different machine controllers using reflection.
        /// </summary>
        private readonly IPartProgramGenerator m_partProgramGenerator;

        /// <summary>
        ///   The test document service.
        /// </summary>
        private readonly TestDocumentService m_testDocumentService;

        /// <summary>
        ///   The unit service.
        /// </summary>
        private readonly IUnitService m_unitService;

        /// <summary>
        ///   Used to determine the axis under test if automatic detection is selected.
        /// </summary>
        private string m_specifiedAxis;

        /// <summary>
        ///   Tracks the current controller name, to detect when it changes.
        /// </summary>
        private string m_currentControllerName;

        /// <summary>
        ///   Backing field for the dwell displayed to the user.
        /// </summary>
        private double m_dwell;

        /// <summary>
        ///   Used to keep track of selected controller definition.
        /// </summary>
        private WcfControllerDefinition m_controllerDefinition;

        /// <summary>
        ///   The feedrate.
        /// </summary>
        private Measurement m_feedrateUnit;

        /// <summary>
        ///   Indicates whether to include the sign detection moves in the generated part program.
        /// </summary>
        private bool m_includeSignDetectionMoves;

        /// <summary>
        ///   Backing field for the WCF input.
        /// </summary>
        private WcfPartProgramInput m_input;

        /// <summary>
        ///   Provides access to interaction with the user.
        /// </summary>
        private IInteractionService m_interactionService;

        /// <summary>
        ///   Backing field for the minimum required dwell.
        /// </summary>
        private double m_minimumRequiredDwell;

        /// <summary>
        ///   Backing field for the available output
        /// </summary>
        private string m_outputProgram;

        /// <summary>
        ///   Backing field for the part program id.
        /// </summary>
        private string m_programId;

        /// <summary>
        ///   Amount for the sign detection moves<para><c>Default value: 0.15</c>.</para>
        /// </summary>
        private double m_signDetectionMovesAmount;

        /// <summary>
        ///   Backing field for a flag indicating whether to include the warning text in the generated part program.
        /// </summary>
        private bool m_includeWarningText;

        /// <summary>
        ///   Indicates whether the dwell has been manually updated.
        /// </summary>
        private bool m_dwellManuallyUpdated;

        /// <summary>
        ///   Encoding of generated part program; defaults to ASCII if none defined.
        /// </summary>
        private Encoding m_encoding = Encoding.ASCII;

        /// <summary>
        ///   Initializes a new instance of the <see cref="PartProgramViewModel" /> class.
        /// </summary>
        /// <param name="testDocumentService">
        ///   <para>Service that provides access to the test document.</para>
        /// </param>
        /// <param name="eventAggregator">
        ///   <para>The publish/subscribe event aggregator instance.</para>
        /// </param>
        /// <param name="unitService">
        ///   <para>The View Model agnostic measurement unit service.</para>
        /// </param>
        /// <param name="interactionService">
        ///   <para>The UI messaging service.</para>
        /// </param>
        /// <param name="generator">
        ///   <para>The part program generation service.</para>
        /// </param>
        /// <param name="generateCommand">
        ///   <para>Generate part program command.</para>
        /// </param>
        /// <param name="canNavigate">
        ///   <para>can Navigate command.</para>
        /// </param>
        [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling")]
        [SuppressMessage(
            "Microsoft.Design",
            "CA1062:Validate arguments of public methods",
            MessageId = "7")]
        [SuppressMessage(
            "Microsoft.Design",
            "CA1062:Validate arguments of public methods",
            MessageId = "6")]
        [SuppressMessage(
            "Microsoft.Design",
            "CA1062:Validate arguments of public methods",
            MessageId = "1")]
        public PartProgramViewModel(
            TestDocumentService testDocumentService,
            IEventAggregator eventAggregator,
            IUnitService unitService,
            IInteractionService interactionService,
            IPartProgramGenerator generator,
            GeneratePartProgramCommand generateCommand,
            CanNavigateBetweenTestLayoutNodesCommand canNavigate)
        {
            Guard.ArgumentNotNull(eventAggregator);
            Guard.ArgumentNotNull(testDocumentService);
            Guard.ArgumentNotNull(unitService);
            Guard.ArgumentNotNull(interactionService);
            Guard.ArgumentNotNull(generator);
            Guard.ArgumentNotNull(generateCommand);
            Guard.ArgumentNotNull(canNavigate);
            m_testDocumentService = testDocumentService;
            m_eventAggregator = eventAggregator;
            m_unitService = unitService;
            m_interactionService = interactionService;
            // These subscriptions let locale, dwell and focus changes, published elsewhere, reset
            // or recompute this view model's state.
            m_eventAggregator.GetEvent<LocaleUnitChangedEvent>().Subscribe(HandleLocaleUnitChanged);
            m_eventAggregator.GetEvent<UpdateMachineDwellEvent>().Subscribe(HandleMachineDwellChanged);
            m_eventAggregator.GetEvent<PartProgramGeneratorOnFocusEvent>().Subscribe(HandlePartProgramGeneratorOnFocusEvent);
            m_partProgramGenerator = generator;
            // The default feedrate of 1000 is taken to be in the locale's target length unit.
            m_feedrateUnit = m_unitService.CreateLocaleMeasurement(1000.0, "UT_LENGTH", "Target");
            m_programId = "123";
            m_signDetectionMovesAmount = 0.15;
            m_includeWarningText = true;
            // An empty view is set up so that bindings and ControllersPresent work before the
            // first focus event fills it.
            MachineController = new ListCollectionView(new List<string>());

            canNavigate.Register(CanNavigateToGenerate);

            GenerateProgram = generateCommand;
            GenerateProgram.Register(CanGenerate, HandleGenerate);
            SaveCommand = new OnDemandCommand();
            SaveCommand.Register(CanSave, HandleSave);
        }

        /// <summary>
        /// Handles machine dwell update events
        /// </summary>
        /// <param name="obj">The object.</param>
        private void HandleMachineDwellChanged(EventArgs obj)
        {
            RefreshCalculatedDwell();
        }

        /// <summary>
        ///   Handles the part program generator on focus event.
        /// </summary>
        /// <param name="obj">The event arguments.</param>
        private void HandlePartProgramGeneratorOnFocusEvent(EventArgs obj)
        {
            // Each focus rebuilds the controller list from the service and drops any generated
            // text, because the test setup may have changed while the view was away.
            InitializeControllers();
            EmptyOutputProgram();
            GenerateProgram.RaiseCanExecuteChanged();
        }

        private void InitializeControllers()
        {
            InitializeControllerType();
            if (MachineController.Count > 0)
            {
                // Encoding is set again here after selection. When no controllers exist,
                // m_encoding keeps its previous value.
                DetermineEncoding();
            }
        }

        /// <summary>
        /// Finds the encoding.
        /// </summary>
        /// <param name="encodingName">Name of the encoding from config.</param>
        /// <returns>The encoding with the given display name, or the system default encoding if not found.</returns>
        public static Encoding FindEncoding(string encodingName)
        {
            // A null or empty name, or a name that matches no installed encoding's display name
            // exactly (case-sensitive), yields Encoding.Default rather than ASCII.
            Encoding controllerDefaultEncoding = Encoding.Default;

            if (string.IsNullOrEmpty(encodingName))
            {
                return controllerDefaultEncoding;
            }

            foreach (var item in Encoding.GetEncodings())
            {
                if (encodingName == item.DisplayName)
                {
                    controllerDefaultEncoding = item.GetEncoding();
                    break;
                }
            }

            return controllerDefaultEncoding;
        }

        private void DetermineEncoding()
        {
            // Assumes a current item exists. It is only called once the list is non-empty and
            // positioned.
            var selectedControllerType = m_partProgramGenerator.GetControllerDefinition(MachineController.CurrentItem.ToString());

            m_encoding = FindEncoding(selectedControllerType.PreferredEncoding);
            if (m_encoding == null)
            {
                m_encoding = Encoding.ASCII;
            }
        }

        /// <summary>
        ///   Gets or sets a value indicating whether to include the sign detection moves in the generated part program<para><c>
        ///     Default value: false
        ///   </c>.</para>
        /// </summary>
        public bool IncludeSignDetectionMoves
        {
            get
            {
                return m_includeSignDetectionMoves;
            }

            set
            {
                if (m_includeSignDetectionMoves != value)
                {
                    m_includeSignDetectionMoves = value;
                    // A changed option empties the output, so text built with the old setting
                    // can't be saved.
                    EmptyOutputProgram();
                }

                RaisePropertyChanged("IncludeSignDetectionMoves");
            }
        }

        /// <summary>
        ///   Gets or sets the dwell<para><c>Default value: 0</c>.</para>
        /// </summary>
        public double Dwell
        {
            get
            {
                return m_dwell;
            }

            set
            {
                // Any assignment through the setter, even of the same value, counts as a manual
                // edit. From then on, recalculations only validate the dwell and no longer replace
                // it.
                m_dwellManuallyUpdated = true;
                if (m_dwell != value)
                {
                    EmptyOutputProgram();
                }

                m_dwell = value;
                ValidateDwell(m_dwell);
            }
        }

        private void ValidateDwell(double dwell)
        {
            // A dwell at or above the minimum clears the error. A negative dwell is a blocking
            // error. A value from zero up to just under the minimum gives only the warning, which
            // still lets generation run.
            if (dwell >= m_minimumRequiredDwell)
            {
                RemoveErrors("Dwell");
            }
            else if (dwell < 0)
            {
                RemoveErrors("Dwell");
                IncludeErrors(new List<string>
                {
                    Resources.Validation_PartProgramDwellLessThanZero
                }, "Dwell");
            }
            else
            {
                RemoveErrors("Dwell");
                IncludeErrors(new List<string>
                {
                    string.Format(CultureInfo.CurrentCulture, Resources.Validation_WarningPartProgramMinimumDwellTime, m_minimumRequiredDwell)
                }, "Dwell");
            }

            // The can-execute state is re-queried because the warning and error states decide
            // whether Generate is enabled.
            RaisePropertyChanged("Dwell");
            GenerateProgram.RaiseCanExecuteChanged();
        }

        /// <summary>
        ///   Gets or sets a flag indicating whether to include the warning text in the generated part program<para><c>Default
        ///     value: true</c>.</para>
        /// </summary>
        public bool IncludeWarningText
        {
            get
            {
                return m_includeWarningText;
            }

            set
            {
                if (m_includeWarningText != value)
                {
                    m_includeWarningText = value;
                    EmptyOutputProgram();
                }

                RaisePropertyChanged("IncludeWarningText");
            }
        }

        /// <summary>
        ///   Gets or sets the feedrate<para><c>Default value: 1000</c>.</para>
        /// </summary>
        public int Feedrate
        {
            get
            {
                return Convert.ToInt32(m_feedrateUnit.Quantity);
            }

            set
            {
                m_feedrateUnit = m_feedrateUnit.ModifyQuantity(value);
                RaisePropertyChanged("Feedrate");
            }
        }

        /// <summary>
        ///   Gets or sets the generate program command.
        /// </summary>
        public OnDemandCommand GenerateProgram
        {
            get;
            set;
        }

        /// <summary>
        ///   Gets a value indicating whether to include the sign detection option.
        /// </summary>
        public bool IncludeSignDetectionOption
        {
            get
            {
                // The sign-detection option is offered only for multi-axis measurement.
                return m_testDocumentService.TestMethod.MeasurementMode == MeasurementMode.MultiAxis;
            }
        }

        /// <summary>
        ///   Gets the available machine controllers.
        /// </summary>
        public ListCollectionView MachineController
        {
            get;
            private set;
        }

        /// <summary>
        ///   Gets or sets the available output
        /// </summary>
        public string OutputProgram
        {
            get
            {
                return m_outputProgram;
            }
            set
            {
                m_outputProgram = value;
                RaisePropertyChanged("OutputProgram");
                // Save is enabled only while there is non-empty output text.
                SaveCommand.RaiseCanExecuteChanged();
            }
        }

        /// <summary>
        ///   Gets or sets the part program id<para><c>Default value: 123</c>.</para>
        /// </summary>
        public string ProgramId
        {
            get
            {
                return m_programId;
            }

            set
            {
                if (m_programId != value)
                {
                    // Any change to the id empties the output, because the id is embedded in the
                    // generated text.
                    EmptyOutputProgram();
                }

                m_programId = value;
                if (!ValidateProgramId(value) || (string.IsNullOrEmpty(value) && string.IsNullOrWhiteSpace(value)))
                {
                    IncludeErrors(
                        new List<string>
                            {
                                Resources.Validation_PartProgramProgramId
                            },
                            "ProgramId");
                }
                else
                {
                    RemoveErrors("ProgramId");
                    RaisePropertyChanged("ProgramId");
                }

                // Generate is re-queried because the id error takes part in ValidationErrorsExist.
                GenerateProgram.RaiseCanExecuteChanged();
            }
        }

        /// <summary>
        ///   Gets or sets the save command.
        /// </summary>
        public OnDemandCommand SaveCommand
        {
            get;
            set;
        }

        /// <summary>
        ///   Gets or sets the error message.
        /// </summary>
        public string ErrorMessage
        {
            get;
            set;
        }

        /// <summary>
        ///   Gets a value indicating whether controllers are present.
        /// </summary>
        public bool ControllersPresent
        {
            get
            {
                return MachineController.Count > 0;
            }
        }

        /// <summary>
        ///   Validates the program id.
        /// </summary>
        /// <param name="text">
        ///   The text.
        /// </param>
        /// <returns>
        ///   <para><see langword="true" /> if successfully validated otherwise <see langword="false" />.</para>
        /// </returns>
        private static bool ValidateProgramId(string text)
        {
            // An empty or whitespace id passes this check. The trimmed text must be at most 255
            // characters from the listed set. Inner whitespace is rejected by the second pattern
            // even though the set admits a space, so "AB 12" fails and " AB12 " passes.
            if (string.IsNullOrWhiteSpace(text))
            {
                return true;
            }

            var whitespaceRegex = new System.Text.RegularExpressions.Regex(@"\s");

            // A-Z a-z 0-9 _ @ . - <space>
            var regex = new System.Text.RegularExpressions.Regex("^[a-zA-Z0-9_@. -]*$");

            text = text.Trim();

            if (text.Length > 255 || !regex.IsMatch(text) || whitespaceRegex.IsMatch(text))
            {
                return false;
            }

            return true;
        }

        /// <summary>
        ///   Refreshes the calculated dwell.
        /// </summary>
        private void RefreshCalculatedDwell()
        {
            // Calculate maximum of averaging period/trigger dwell X 2 (double for both Forward & Reverse)
            double dwell = 0;
            // The minimum dwell is twice the larger of the averaging period and the trigger dwell.
            // For example, an averaging period of 1.2 and a trigger dwell of 0.5 give a minimum of
            // 2.4.
            if (m_testDocumentService.TestMethod.AveragingPeriod >= m_testDocumentService.TestMethod.TriggerSettings.TriggerDwell)
            {
                dwell = 2 * m_testDocumentService.TestMethod.AveragingPeriod;
            }
            else
            {
                dwell = 2 * m_testDocumentService.TestMethod.TriggerSettings.TriggerDwell;
            }

            m_minimumRequiredDwell = dwell;
            // A dwell the user has typed is never overwritten. It is only re-checked against the
            // new minimum. Otherwise the shown dwell is the minimum rounded up, so 2.4 becomes 3,
            // and the backing field is set directly so the manual flag stays false.
            if (!m_dwellManuallyUpdated)
            {
                m_dwell = Math.Ceiling(dwell);
                RaisePropertyChanged("Dwell");
                EmptyOutputProgram();
            }
            else
            {
                ValidateDwell(m_dwell);
            }
        }

        /// <summary>
        ///   Determines whether this command can generate a part program.
        /// </summary>
        /// <returns><see langword="true" /> if command can <para>Progress</para><para>Generate a part
        ///     program</para>; otherwise<para><see langword="false" />.</para></returns>
        private bool CanGenerate()
        {
            // Generation needs an acceptable validation state and at least one controller. When
            // the service could not be reached, the controller list is empty, so this is false.
            return ValidationErrorsExist() && MachineController.Count > 0;
        }

        /// <summary>
        ///   Checks whether the current validation state allows progressing.
        /// </summary>
        /// <returns>
        ///   <para><see langword="true" /> if there are no errors, or only the minimum dwell warning; otherwise <see langword="false" />.</para>
        /// </returns>
        private bool ValidationErrorsExist()
        {
            var allErrors = AllErrors;

            if (allErrors.Count == 0)
            {
                return true;
            }

            // A special case - Enable run, but provide a warning about the minimum required dwell
            if (allErrors.Count == 1 && allErrors.ContainsKey("Dwell") && allErrors["Dwell"].Count == 1 && allErrors["Dwell"][0].Equals(string.Format(CultureInfo.CurrentCulture, Resources.Validation_WarningPartProgramMinimumDwellTime, m_minimumRequiredDwell)))
            {
                return true;
            }

            return false;
        }

        private bool CanNavigateToGenerate()
        {
            return ValidationErrorsExist();
        }

        /// <summary>
        ///   Indicates whether we can save.
        /// </summary>
        /// <returns>
        ///   <para><see langword="true" /> if we can save; otherwise <see langword="false" />.
        ///     </para>
        /// </returns>
        private bool CanSave()
        {
            return !string.IsNullOrEmpty(OutputProgram);
        }

        /// <summary>
        ///   Handles the controller type changed even.
        /// </summary>
        /// <param name="sender">
        ///   The sender.
        /// </param>
        /// <param name="e">
        ///   The events.
        /// </param>
        private void ControllerType_CurrentChanged(object sender, EventArgs e)
        {
            // This reacts only to a real change of controller name. Re-selecting the same
            // controller keeps the current encoding and output.
            if (m_currentControllerName != MachineController.CurrentItem.ToString())
            {
                m_currentControllerName = MachineController.CurrentItem.ToString();
                DetermineEncoding();
                EmptyOutputProgram();
            }
        }

        /// <summary>
        ///   Empties the output program.
        /// </summary>
        private void EmptyOutputProgram()
        {
            OutputProgram = string.Empty;
        }

        /// <summary>
        ///   Gets target sequence kind.
        /// </summary>
        /// <param name="targetSequenceKindString">
        ///   The target sequence kind string.
        /// </param>
        /// <returns>
        ///   <para>Target sequence kind.</para>
        /// </returns>
        private static WcfTargetSequenceKind GetTargetSequenceKind(string targetSequenceKindString)
        {
            // An unrecognised or null name gives the enum's default value, not an error.
            WcfTargetSequenceKind targetSequenceKind = default(WcfTargetSequenceKind);
            switch (targetSequenceKindString)
            {
                case "Linear":
                    targetSequenceKind = WcfTargetSequenceKind.Linear;
                    break;
                case "Pilgrim":
                    targetSequenceKind = WcfTargetSequenceKind.Pilgrim;
                    break;
                case "Pendulum":
                    targetSequenceKind = WcfTargetSequenceKind.Pendulum;
                    break;
                case "ISO-10360":
                    targetSequenceKind = WcfTargetSequenceKind.Iso10360;
                    break;
                default:
                    break;
            }

            return targetSequenceKind;
        }

        /// <summary>
        ///   Handles the part program generate event.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
        private void HandleGenerate()
        {
            m_input = new WcfPartProgramInput();
            m_specifiedAxis = m_testDocumentService.TestMethod.AxisDefinition.AxisName;
            if (m_testDocumentService.TestMethod.AutoDetectAxis)
            {
                // Cancel leaves m_input new but unsent and does not touch OutputProgram or the
                // service.
                AxisSelectionResult axisSelectionResult = m_interactionService.ShowAxisSelectionView();
                if (axisSelectionResult == AxisSelectionResult.Cancel)
                {
                    return;
                }

                m_input.AxisUnderTest = axisSelectionResult.ToString();
            }
            else
            {
                m_input.AxisUnderTest = m_specifiedAxis;
            }

            m_input.PartProgramId = ProgramId;
            m_input.IsBidirectional = m_testDocumentService.TestMethod.IsBidirectional;
            m_input.NumberOfRuns = m_testDocumentService.TestMethod.NumberOfRuns;

            IUnit metres = m_unitService.FindUnit("metres", "UT_LENGTH");
            var millimetres = m_unitService.FindUnit("millimetres", "UT_LENGTH");
            // Overrun and targets are held in metres, and the sign-detection amount in
            // millimetres. All are converted to the program unit, for example a 0.01 m overrun
            // becomes 10 mm or about 0.3937 in, and 0.15 mm becomes about 0.0059 in.
            Measurement overrunUnit = new Measurement(m_testDocumentService.TestMethod.Overrun, metres);
            Measurement signDetectionMovesUnit = new Measurement(m_signDetectionMovesAmount, millimetres);

            // use inches if that is the locale unit, otherwise millimetres
            IUnit systemUnit = m_unitService.FindLocaleUnit("UT_LENGTH", "Target");
            // Any locale length unit other than inches produces a millimetre program.
            if (!systemUnit.Name.Equals("inches"))
            {
                systemUnit = millimetres;
            }

            m_input.Overrun = overrunUnit.ToUnit(systemUnit).Quantity;
            m_input.TargetSequenceKind = GetTargetSequenceKind(m_testDocumentService.TestMethod.TargetSequenceKind);
            var nominalTargets = m_testDocumentService.TestMethod.Targets;
            var targetPositions = new List<double>();
            foreach (NominalTarget nominalTarget in nominalTargets)
            {
                Measurement nominalTargetUnit = new Measurement(nominalTarget.Value, metres);
                targetPositions.Add(nominalTargetUnit.ToUnit(systemUnit).Quantity);
            }

            // Feedrate is sent as the whole number in the current locale unit, not converted to
            // systemUnit.
            m_input.Feedrate = Feedrate;
            m_input.TargetPositions = targetPositions.ToArray();
            m_input.Dwell = Dwell;
            m_input.PartProgramUnit = systemUnit.Name;
            m_input.IncludeAutomaticSignDetection = IncludeSignDetectionMoves;
            m_input.IncludeWarningText = m_includeWarningText;

            if (IncludeSignDetectionMoves)
            {
                var axisList = new List<string>();

                // Always use MPE axes
                axisList.Add("X");
                axisList.Add("Y");
                axisList.Add("Z");

                // Sign-detection moves always use the X, Y and Z axes, regardless of the axis
                // under test.
                m_input.SignDetectionAxes = axisList.ToArray();
                m_input.SignDetectionMovesAmount = signDetectionMovesUnit.ToUnit(systemUnit).Quantity;
            }

            try
            {
                var selectedMachineController = MachineController.CurrentItem.ToString();
                // The definition is stored before generating because HandleSave reads its file
                // extension. If this call throws, the earlier definition is kept.
                m_controllerDefinition = m_partProgramGenerator.GetControllerDefinition(selectedMachineController);
                OutputProgram = m_partProgramGenerator.GeneratePartProgram(m_input, selectedMachineController);
            }
            catch (Exception)
            {
                m_interactionService.ShowMessageBox(Resources.Error_PartProgramGenerationFailed, Resources.Error, MessageBoxButton.OK, MessageBoxImage.Hand);
            }
        }

        /// <summary>
        ///   Handles the locale unit changed event.
        /// </summary>
        /// <param name="unitService">The unit service.</param>
        private void HandleLocaleUnitChanged(IUnitService unitService)
        {
            if (!string.IsNullOrEmpty(OutputProgram))
            {
                EmptyOutputProgram();
            }

            // The feedrate is converted into the new locale unit and then re-set as a whole
            // number. For example, 1000 mm becomes 39.37 in and is stored as 39, so switching back
            // gives about 991 mm, not 1000.
            m_feedrateUnit = m_feedrateUnit.ToUnit(unitService.FindLocaleUnit("UT_LENGTH", "Target"));
            Feedrate = Convert.ToInt32(m_feedrateUnit.Quantity);
        }

        /// <summary>
        ///   Handle save command.
        /// </summary>
        private void HandleSave()
        {
            string fileExtensionFilterString;
            if (m_controllerDefinition.FileExtension != null)
            {
                // The extension is appended after "|*", so a value such as ".nc" yields the filter
                // "*.nc".
                fileExtensionFilterString = Resources.Dialog_SavePartProgram + "|*" + m_controllerDefinition.FileExtension;
            }
            else
            {
                fileExtensionFilterString = Resources.Dialog_SavePartProgram + "|*.txt";
            }

            string fileName = m_interactionService.ShowSaveFileDialog(Resources.Dialog_SavePartProgram, ProgramId, fileExtensionFilterString);
            // An empty name means the dialog was cancelled, and nothing is written.
            if (!string.IsNullOrEmpty(fileName))
            {
                // The file is written in the selected controller's encoding, which is ASCII until
                // a controller has been resolved.
                File.WriteAllText(fileName, OutputProgram, m_encoding);
            }
        }

        /// <summary>
        ///   Initializes the controller type.
        /// </summary>
        private void InitializeControllerType()
        {
            bool controllerConfigErrorExists = false;
            // The list is reset first so that a failed fetch leaves an empty list.
            // ControllersPresent and CanGenerate then report false, not a stale list.
            MachineController = new ListCollectionView(new List<string>());
            try
            {
                var machineControllers = m_partProgramGenerator.FetchAvailableControllerNames;
                MachineController = new ListCollectionView(machineControllers.ToList<string>());

                // The flag is true when controllers were returned. In that case the first one is
                // selected. Otherwise the service's invalid-configuration text, if any, is shown.
                if (MachineController.Count > 0)
                {
                    controllerConfigErrorExists = true;
                }

                // The handler is attached before the move to position 0, so that move raises
                // CurrentChanged and sets the encoding and the tracked controller name for the
                // first entry.
                MachineController.CurrentChanged += ControllerType_CurrentChanged;

                if (controllerConfigErrorExists)
                {
                    MachineController.MoveCurrentToPosition(0);
                }
                else
                {
                    string invalidControllerConfigMessage = m_partProgramGenerator.GetInvalidControllersWarning;

                    if (!string.IsNullOrEmpty(invalidControllerConfigMessage))
                    {
                        // Show the user a message
                        m_interactionService.ShowMessageBox(invalidControllerConfigMessage, Resources.Error, MessageBoxButton.OK, MessageBoxImage.Hand);
                    }
                }
            }
            catch (InvalidOperationException)
            {
                m_interactionService.ShowMessageBox(Resources.Error_GenerateServiceNotRunning, Resources.Error, MessageBoxButton.OK, MessageBoxImage.Hand);
            }

            // MachineController was replaced with a new view, so bindings must be told to re-read
            // it and the derived ControllersPresent.
            RaisePropertyChanged("MachineController");
            RaisePropertyChanged("ControllersPresent");
        }
    }
}
