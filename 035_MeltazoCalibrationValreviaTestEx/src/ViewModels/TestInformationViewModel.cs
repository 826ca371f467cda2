namespace Meltazo.Calibration.Valrevia.TestExplorer.ViewModels
{
    #region

    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Globalization;
    using System.Linq;
    using System.Windows;
    using System.Windows.Data;
    using System.Windows.Input;

    using Microsoft.Practices.Prism.Commands;
    using Microsoft.Practices.Prism.Mvvm;
    using Microsoft.Practices.Prism.PubSubEvents;
    using Microsoft.Practices.Unity;
    using Microsoft.Practices.Unity.Utility;

    using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;
    using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
    using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
    using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;
    using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
    using Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels;
    using Meltazo.Calibration.Valrevia.Infrastructure.Services;
    using Meltazo.Calibration.Valrevia.Model.Interface;
    using Meltazo.Calibration.Valrevia.Model.Library;
    using Meltazo.Calibration.Valrevia.Model.Machine;
    using Meltazo.Calibration.Valrevia.Model.Test;
    using Meltazo.Calibration.Valrevia.TestExplorer.Services;
    using Meltazo.Calibration.UnitService.Interface;

    #endregion

    /// <summary>
    ///     View Model representing test information
    /// </summary>
    public class TestInformationViewModel : BindableBase, IDisposable, IPrintableView
    {
        private readonly IUnityContainer m_container;

        private readonly IEventAggregator m_eventAggregator;

        private readonly MeasurementUnitChangeService m_measurementUnitChangeService;

        private readonly SubscriptionToken m_subToken;

        private readonly ITest m_test;

        private string m_firstTarget;

        private string m_lastTarget;

        private string m_machineName;

        private bool m_machineNameChanged;

        private string m_machineNameInfo;

        private bool m_notesChanged;

        private bool m_notesError;

        private string m_operator;

        private bool m_operatorChanged;

        private TestInformationPrintService m_printService;

        private IStringService m_stringService;

        private string m_targetList;

        private string m_targetUnit;

        private int m_targResolution;

        private string m_testNotesValue;

        private ITestRepository m_testRepo;

        private string m_title;

        private bool m_titleChanged;

        private IOrderedEnumerable<DateTime> m_captureTimeInOrder;

        private IUnitService m_unitService;

        /// <summary>
        ///     Initializes a new instance of the <see cref="TestInformationViewModel" /> class.
        /// </summary>
        /// <param name="test">
        ///     The test.
        /// </param>
        /// <param name="container">
        /// The container.
        /// </param>
        public TestInformationViewModel(ITest test, IUnityContainer container)
        {
            // Null test or container is rejected here, before any service is resolved.
            Guard.ArgumentNotNull(test, "test");
            Guard.ArgumentNotNull(container, "container");
            
            this.m_stringService = container.Resolve<IStringService>();
            this.m_unitService = container.Resolve<IUnitService>();

            CalibrationTestDocument testDocument = test.TestDoc;
            this.m_test = test;
            // Method and Result are required. Later code reads Method and Result members without
            // further checks.
            Guard.ArgumentNotNull(testDocument.Method, "testDocument method");
            Guard.ArgumentNotNull(testDocument.Result, "testDocument result");
            // This is fixed for the life of the view model. It decides whether edits to the notes
            // can enable Save.
            this.IsAngstConvertedData = AngstHelperService.IsAngstData(test.TestDoc);
            this.OnPropertyChanged(() => this.IsAngstConvertedData);

            this.m_eventAggregator = container.Resolve<IEventAggregator>();
            ITestRepositoryProvider testRepositoryProvider = container.Resolve<ITestRepositoryProvider>();
            this.m_testRepo = testRepositoryProvider.Current;
            this.m_measurementUnitChangeService = container.Resolve<MeasurementUnitChangeService>();
            this.m_testNotesValue = string.Empty;
            this.m_notesError = false;

            // Subscribe for supported language
            if (this.m_eventAggregator != null)
            {
                SettingsChangedEvent settingsChangedEvent = this.m_eventAggregator.GetEvent<SettingsChangedEvent>();
                if (settingsChangedEvent != null)
                {
                    // The token is kept so Dispose can unsubscribe. Without that, the aggregator
                    // would keep calling OnSettingsChanged on this instance.
                    this.m_subToken = settingsChangedEvent.Subscribe(this.OnSettingsChanged);
                }
            }

            this.StyleSheetPath = SettingsManager.Instance.PrintStylePath;
            this.TestDocument = testDocument;

            // An explicit method title takes precedence. The document name is used only when the
            // title is null.
            if (testDocument.Method.Title != null)
            {
                this.m_title = testDocument.Method.Title;
            }
            else
            {
                this.m_title = testDocument.Name;
            }

            if (testDocument.Result != null)
            {
                this.m_operator = testDocument.Result.Operator;
            }
            
            if (testDocument.AxesUnderTest != null)
            {
                if (testDocument.AxesUnderTest.Machine != null)
                {
                    this.m_machineName = testDocument.AxesUnderTest.Machine.Name;
                }
            }

            // Capture times are ordered once here. Later refreshes reuse this sequence rather than
            // reading the document again.
            this.m_captureTimeInOrder = TestInformationPrintService.GetTargetsCaptureTime(testDocument);

            // Fields were set directly above, bypassing the setters, so loading never marks
            // anything as changed.
            this.m_notesChanged = false;
            this.m_titleChanged = false;
            this.m_operatorChanged = false;
            this.m_machineNameChanged = false;

            this.MachineNameInfo = string.Empty;

            this.SaveCommand = new DelegateCommand(this.HandleSaveCommand, this.IsRequiredToSaveTest);
            this.m_container = container;
            // The print service is given the document cast to CalibrationTestDocument. Any other
            // ITestDocument type arrives as null.
            this.m_printService = new TestInformationPrintService(this.m_container, this.TestDocument as CalibrationTestDocument, this.m_stringService);
        }

        /// <summary>
        ///     Gets the Angst notes.
        /// </summary>
        /// <value>Angst notes to be printed.</value>
        public string AngstNotes
        {
            get
            {
                // This uses GetString, not the settings-culture lookup. PopulateTestComments uses
                // the same key when checking for an existing Angst note.
                return this.m_stringService.GetString("LblAngstCommentValue");
            }
        }

        /// <summary>
        ///     Gets the axes configurations.
        /// </summary>
        /// <value>
        ///     The axes configurations.
        /// </value>
        public List<MachineAxis> AxesConfigurations { get; private set; }

        /// <summary>
        ///     Gets the axis of travel.
        /// </summary>
        /// <value>
        ///     The axis of travel.
        /// </value>
        public string AxisOfTravel { get; private set; }

        /// <summary>
        ///     Gets or sets the first target.
        /// </summary>
        /// <value>
        ///     The first target.
        /// </value>
        public string FirstTarget
        {
            get
            {
                return this.m_firstTarget;
            }

            set
            {
                this.m_firstTarget = value;
                this.OnPropertyChanged("FirstTarget");
            }
        }

        /// <summary>
        ///     Gets the instrument settings.
        /// </summary>
        /// <value>
        ///     The instrument settings.
        /// </value>
        public ICollectionView InstrumentSettings { get; private set; }

        /// <summary>
        ///     Data is Angst converted or not
        /// </summary>
        public bool IsAngstConvertedData { get; private set; }

        /// <summary>
        ///     Gets or sets the last target.
        /// </summary>
        /// <value>
        ///     The last target.
        /// </value>
        public string LastTarget
        {
            get
            {
                return this.m_lastTarget;
            }

            set
            {
                this.m_lastTarget = value;
                this.OnPropertyChanged("LastTarget");
            }
        }

        /// <summary>
        ///     Gets the lbl axes configuration.
        /// </summary>
        /// <value>
        ///     The LBL axes configuration.
        /// </value>
        public string LblAxesConfiguration
        {
            get
            {
                return this.m_stringService.GetSettingsCultureString("LblAxesConfiguration");
            }
        }

        /// <summary>
        ///     Gets the lbl calibration date.
        /// </summary>
        /// <value>
        ///     The LBL calibration date.
        /// </value>
        public string LblCalibrationDate
        {
            get
            {
                return this.m_stringService.GetSettingsCultureString("LblCalibrationDate");
            }
        }

        /// <summary>
        ///     Gets the lbl certificate no.
        /// </summary>
        /// <value>
        ///     The LBL certificate no.
        /// </value>
        public string LblCertificateNo
        {
            get
            {
                return this.m_stringService.GetSettingsCultureString("LblCertificateNo");
            }
        }

        /// <summary>
        ///     Gets the lbl instrument settings.
        /// </summary>
        /// <value>
        ///     The LBL instrument settings.
        /// </value>
        public string LblInstrumentSettings
        {
            get
            {
                return this.m_stringService.GetSettingsCultureString("LblInstrumentSettings");
            }
        }

        /// <summary>
        ///     Gets the lbl machine info.
        /// </summary>
        /// <value>
        ///     The LBL machine info.
        /// </value>
        public string LblMachineInfo
        {
            get
            {
                return this.m_stringService.GetSettingsCultureString("LblMachineInfo");
            }
        }

        /// <summary>
        ///     Gets the lbl manufacturer.
        /// </summary>
        /// <value>
        ///     The LBL manufacturer.
        /// </value>
        public string LblManufacturer
        {
            get
            {
                return this.m_stringService.GetSettingsCultureString("LblManufacturer");
            }
        }

        /// <summary>
        ///     Gets the lbl model.
        /// </summary>
        /// <value>
        ///     The LBL model.
        /// </value>
        public string LblModel
        {
            get
            {
                return this.m_stringService.GetSettingsCultureString("LblModel");
            }
        }

        /// <summary>
        ///     Gets the lbl name.
        /// </summary>
        /// <value>
        ///     The LBL name.
        /// </value>
        public string LblName
        {
            get
            {
                return this.m_stringService.GetSettingsCultureString("LblName");
            }
        }

        /// <summary>
        ///     Gets the lbl notes.
        /// </summary>
        /// <value>
        ///     The LBL notes.
        /// </value>
        public string LblNotes
        {
            get
            {
                return this.m_stringService.GetSettingsCultureString("LblNotes");
            }
        }

        /// <summary>
        ///     Gets the lbl operator.
        /// </summary>
        /// <value>
        ///     The LBL operator.
        /// </value>
        public string LblOperator
        {
            get
            {
                return this.m_stringService.GetSettingsCultureString("LblOperator");
            }
        }

        /// <summary>
        ///     Gets the lbl organization.
        /// </summary>
        /// <value>
        ///     The LBL organization.
        /// </value>
        public string LblOrganization
        {
            get
            {
                return this.m_stringService.GetSettingsCultureString("LblOrganization");
            }
        }

        /// <summary>
        ///     Gets the lbl serial number.
        /// </summary>
        /// <value>
        ///     The LBL serial number.
        /// </value>
        public string LblSerialNumber
        {
            get
            {
                return this.m_stringService.GetSettingsCultureString("LblSerialNumber");
            }
        }

        /// <summary>
        ///     Gets the lbl software info.
        /// </summary>
        /// <value>
        ///     The LBL software info.
        /// </value>
        public string LblSoftwareInfo
        {
            get
            {
                return this.m_stringService.GetSettingsCultureString("LblSoftwareInfo");
            }
        }

        /// <summary>
        ///     Gets the lbl tags.
        /// </summary>
        /// <value>
        ///     The LBL tags.
        /// </value>
        public string LblTags
        {
            get
            {
                return this.m_stringService.GetSettingsCultureString("LblTags");
            }
        }

        /// <summary>
        ///     Gets the lbl test equipment.
        /// </summary>
        /// <value>
        ///     The LBL test equipment.
        /// </value>
        public string LblTestEquipment
        {
            get
            {
                return this.m_stringService.GetSettingsCultureString("LblTestEquipment");
            }
        }

        /// <summary>
        ///     Gets the lbl test info.
        /// </summary>
        /// <value>
        ///     The LBL test info.
        /// </value>
        public string LblTestInfo
        {
            get
            {
                return this.m_stringService.GetSettingsCultureString("LblTestInfo");
            }
        }

        /// <summary>
        ///     Gets the lbl test method.
        /// </summary>
        /// <value>
        ///     The LBL test method.
        /// </value>
        public string LblTestMethod
        {
            get
            {
                return this.m_stringService.GetSettingsCultureString("LblTestMethod");
            }
        }

        /// <summary>
        ///     Gets the lbl test notes.
        /// </summary>
        /// <value>
        ///     The LBL test notes.
        /// </value>
        public string LblTestNotesName
        {
            get
            {
                return this.m_stringService.GetSettingsCultureString("_testnotes");
            }
        }

        /// <summary>
        ///     Gets the lbl test parameters.
        /// </summary>
        /// <value>
        ///     The LBL test parameters.
        /// </value>
        public string LblTestParameters
        {
            get
            {
                return this.m_stringService.GetSettingsCultureString("LblTestParameters");
            }
        }

        /// <summary>
        ///     Gets the lbl title.
        /// </summary>
        /// <value>
        ///     The LBL title.
        /// </value>
        public string LblTitle
        {
            get
            {
                return this.m_stringService.GetSettingsCultureString("LblTitle");
            }
        }

        /// <summary>
        ///     Gets the machine info.
        /// </summary>
        /// <value>
        ///     The machine info.
        /// </value>
        public ICollectionView MachineInfo { get; private set; }

        /// <summary>
        ///     Gets or sets the machine name.
        /// </summary>
        /// <value>
        ///     The machine name.
        /// </value>
        public string MachineName
        {
            get
            {
                return this.m_machineName;
            }

            set
            {
                // Every assignment marks the field as changed and enables Save, even when the
                // value is the same. Title and Operator behave the same way.
                this.m_machineName = value;
                this.m_machineNameChanged = true;
                this.SaveCommand.IsActive = true;
                this.SaveCommand.RaiseCanExecuteChanged();
                this.OnPropertyChanged("MachineName");
            }
        }

        /// <summary>
        ///     Gets or sets the machine name info.
        /// </summary>
        /// <value>
        ///     The machine name info.
        /// </value>
        public string MachineNameInfo 
        { 
            get
            {
                return this.m_machineNameInfo;
            }

            set
            {
                this.m_machineNameInfo = value;
                this.OnPropertyChanged("MachineNameInfo");
            } 
        }

        /// <summary>
        ///     Gets or sets the operator.
        /// </summary>
        /// <value>
        ///     The operator.
        /// </value>
        public string Operator
        {
            get
            {
                return this.m_operator;
            }

            set
            {
                this.m_operator = value;
                this.m_operatorChanged = true;
                this.SaveCommand.IsActive = true;
                this.SaveCommand.RaiseCanExecuteChanged();
                this.OnPropertyChanged("Operator");
            }
        }

        /// <summary>
        ///     Gets the print command.
        /// </summary>
        /// <value>
        ///     The print command.
        /// </value>
        public ICommand PrintCommand { get; private set; }

        /// <summary>
        ///     Gets the save command.
        /// </summary>
        /// <value>The save command.</value>
        public DelegateCommand SaveCommand { get; private set; }

        /// <summary>
        ///     Gets the software info.
        /// </summary>
        /// <value>
        ///     The software info.
        /// </value>
        public ICollectionView SoftwareInfo { get; private set; }

        /// <summary>
        /// Gets or sets the style sheet path.
        /// </summary>
        /// <value>
        /// The style sheet path.
        /// </value>
        public string StyleSheetPath { get; set; }

        /// <summary>
        ///     Gets or sets the list of targets.
        /// </summary>
        public string TargetList
        {
            get
            {
                return this.m_targetList;
            }

            set
            {
                this.m_targetList = value;
                this.OnPropertyChanged("TargetList");
            }
        }

        /// <summary>
        ///     Gets or sets the target unit.
        /// </summary>
        /// <value>
        ///     The target unit.
        /// </value>
        public string TargetUnit
        {
            get
            {
                return this.m_targetUnit;
            }

            set
            {
                this.m_targetUnit = value;
                this.OnPropertyChanged("TargetUnit");
            }
        }

        /// <summary>
        ///     Gets the test comments.
        /// </summary>
        /// <value>
        ///     The test comments.
        /// </value>
        public ICollectionView TestComments { get; private set; }

        /// <summary>
        ///     Gets the test document.
        /// </summary>
        /// <value>
        ///     The test document.
        /// </value>
        public ITestDocument TestDocument { get; private set; }

        /// <summary>
        ///     Gets the test equipment.
        /// </summary>
        /// <value>
        ///     The test equipment.
        /// </value>
        public ICollectionView TestEquipment { get; private set; }

        /// <summary>
        ///     Gets the test info.
        /// </summary>
        /// <value>
        ///     The test info.
        /// </value>
        public ICollectionView TestInfo { get; private set; }

        /// <summary>
        ///     Gets the test method information.
        /// </summary>
        /// <value>
        ///     The test method information.
        /// </value>
        public ICollectionView TestMethodInfo { get; private set; }

        /// <summary>
        ///     Gets or sets the test notes value.
        /// </summary>
        /// <value>
        ///     The test notes value.
        /// </value>
        /// <example><code>TestInformationViewModel.TestNotesValue = "Hello World"</code></example>
        public string TestNotesValue
        {
            get
            {
                return this.m_testNotesValue;
            }

            set
            {
                // Assigning the same text again does nothing, so setting the value it already has
                // never marks the notes as changed.
                if (this.m_testNotesValue != value)
                {
                    this.m_testNotesValue = value;
                    this.m_notesChanged = true;
                    try
                    {
                        // The new text is stored before validation, so an invalid value stays in
                        // the field while m_notesError holds Save disabled.
                        this.ValidateNotesText(this.m_testNotesValue);
                        this.m_notesError = false;
                        // For Angst-converted data this returns before Save is activated and
                        // before any change notification. The notes flag is still set, but Save
                        // becomes enabled only if another field has been edited.
                        if (this.IsAngstConvertedData)
                        {
                            // In case of angst converted data, doesn't allow the user to save the test notes.
                            return;
                        }
                                                
                        this.SaveCommand.IsActive = true;
                        this.SaveCommand.RaiseCanExecuteChanged();
                        this.OnPropertyChanged(() => this.TestNotesValue);
                    }
                    catch (Exception)
                    {
                        // On invalid text Save is forced off, the property is re-announced so
                        // bindings can show the error, and the exception is rethrown to the
                        // binding or caller.
                        this.m_notesError = true;
                        this.SaveCommand.IsActive = false;
                        this.SaveCommand.RaiseCanExecuteChanged();
                        this.OnPropertyChanged(() => this.TestNotesValue);

                        throw;
                    }
                }
            }
        }

        /// <summary>
        ///     Gets the test parameters.
        /// </summary>
        /// <value>
        ///     The test parameters.
        /// </value>
        public ICollectionView TestParameters { get; private set; }

        /// <summary>
        ///     Gets or sets the title.
        /// </summary>
        /// <value>
        ///     The title.
        /// </value>
        public string Title
        {
            get
            {
                return this.m_title;
            }

            set
            {
                this.m_title = value;
                this.m_titleChanged = true;
                this.SaveCommand.IsActive = true;
                this.SaveCommand.RaiseCanExecuteChanged();
                this.OnPropertyChanged("Title");
            }
        }

        /// <summary>
        ///     Gets the view PDF command.
        /// </summary>
        /// <value>
        ///     The view PDF command.
        /// </value>
        public ICommand ViewPdfCommand { get; private set; }

        /// <summary>
        ///     Builds the test information.
        /// </summary>
        public void BuildTestInformation()
        {
            // This method creates Print, ViewPdf and Save commands and fills every list. It must
            // run before the view binds to those properties, because none of them raises a change
            // notification here.
            ITestDocument testDocument = this.TestDocument;

            this.PrintCommand = new DelegateCommand(this.HandlePrintCommand);
            this.ViewPdfCommand = new DelegateCommand(this.HandlePrintPreview);
            var settingsManager = SettingsManager.Instance;

            this.SaveCommand = new DelegateCommand(this.HandleSaveCommand, this.IsRequiredToSaveTest);
            // The resolution for the current target unit goes into m_targResolution. The same
            // value is refreshed in OnSettingsChanged.
            IUnit result = settingsManager.GetLocalTargetUnit(this.TestDocument, out this.m_targResolution);

            this.TestEquipment = new CollectionView(testDocument.Result.Equipment);
            // TargetUnit must be set before PopulateTestMethod runs, because the first, last and
            // target-list labels append this symbol.
            this.TargetUnit = result.Symbol;

            this.PopulateMachineInfo();
            this.PopulateTestMethod();
            this.PopulateAxesConfiguration();
            this.PopulateTestInstruments(testDocument);
            this.PopulateTestParams(testDocument);
            this.PopulateTestComments(testDocument);
            this.PopulateTestInfo();
            this.PopulateSoftwareInfo();
        }

        /// <summary>
        ///     Releases the resources used by this view model.
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        ///     Prints the test information to the specified path.
        /// </summary>
        /// <param name="path">
        ///     The path.
        /// </param>
        public void Print(string path)
        {
            this.m_printService.Print(path);
        }

        /// <summary>
        ///     Disposes the specified disposing.
        /// </summary>
        /// <param name="disposing">
        ///     if set to <c>true</c> [disposing].
        /// </param>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Dispose(true) assumes the constructor resolved an event aggregator.
                // Unsubscribing with the stored token detaches OnSettingsChanged.
                SettingsChangedEvent settingsChangedEvent = this.m_eventAggregator.GetEvent<SettingsChangedEvent>();
                if (settingsChangedEvent != null)
                {
                    settingsChangedEvent.Unsubscribe(this.m_subToken);
                }
            }
        }

        /// <summary>
        ///     Checks the axis are equal.
        /// </summary>
        /// <param name="axis">
        ///     The axis.
        /// </param>
        /// <param name="axesAreEqual">
        ///     if set to <c>true</c> [axes are equal].
        /// </param>
        /// <returns>
        ///     The result of the check.
        /// </returns>
        private bool CheckAxisAreEqual(IMachineAxis axis, bool axesAreEqual)
        {
            // An axis with no definition leaves the incoming result unchanged. Because
            // GetAxisTravel passes true, such an axis counts as a match.
            if (axis.Definition != null)
            {
                int axisDefinitionsCount = axis.Definition.Count;
                // A definition of a different length from the move vector never matches.
                if (axisDefinitionsCount != this.TestDocument.Method.MoveVector.Count)
                {
                    axesAreEqual = false;
                }
                else
                {
                    for (int i = 0; i < axisDefinitionsCount; i++)
                    {
                        // Double.Epsilon is the smallest positive double, so this is effectively
                        // an exact component comparison. For example, 1.0 and 0.9999999 do not
                        // match.
                        if (Math.Abs(axis.Definition[i] - this.TestDocument.Method.MoveVector[i]) > Double.Epsilon)
                        {
                            axesAreEqual = false;
                            break;
                        }
                    }
                }
            }

            return axesAreEqual;
        }

        /// <summary>
        /// Converts the property value to Yes or No.
        /// </summary>
        /// <returns>The converted string.</returns>
        private string ConvertBoolToYesNo()
        {
            // Yes or No is taken from the document's pseudo-target flag and localised.
            bool filetContainsPseudoTargets = this.TestDocument.Method.TargetInfo.ContainsPseudoTargets;
            
            if (filetContainsPseudoTargets)
            {
                return this.m_stringService.TryGetLocalisedString("Yes");
            }
            else
            {
                return this.m_stringService.TryGetLocalisedString("No");
            }
        }

        /// <summary>
        ///     Gets the axis travel.
        /// </summary>
        /// <returns>
        ///     The axis travel.
        /// </returns>
        private string GetAxisTravel()
        {
            string travel = string.Empty;
            // The first axis whose definition matches the move vector is reported. With no move
            // vector the first axis is used. An empty axis list gives an empty string.
            if (this.TestDocument.Method.MoveVector != null && this.TestDocument.Method.MoveVector.Count > 0)
            {
                foreach (IMachineAxis axis in this.TestDocument.AxesUnderTest.Axes)
                {
                    bool axesAreEqual = true;
                    axesAreEqual = this.CheckAxisAreEqual(axis, axesAreEqual);

                    if (axesAreEqual)
                    {
                        travel = axis.Name;
                        break;
                    }
                }
            }
            else if (this.TestDocument.AxesUnderTest.Axes.Count > 0)
            {
                travel = this.TestDocument.AxesUnderTest.Axes[0].Name;
            }

            return travel;
        }

        /// <summary>
        /// Gets the channel for test document.
        /// </summary>
        /// <param name="channel">The channel.</param>
        /// <returns>The channel found in the test document, or the given channel.</returns>
        private ChannelInfo GetChannelForTestDocument(ChannelInfo channel)
        {
            // Each later match overwrites the earlier one, so the priority is ATC, then ATB, then
            // ARA, then ATA. If none of these keys is present, the channel passed in is returned
            // unchanged.
            if (this.TestDocument.Channels.ContainsKey("ATA"))
            {
                channel = this.TestDocument.Channels["ATA"];
            }

            if (this.TestDocument.Channels.ContainsKey("ARA"))
            {
                channel = this.TestDocument.Channels["ARA"];
            }

            if (this.TestDocument.Channels.ContainsKey("ATB"))
            {
                channel = this.TestDocument.Channels["ATB"];
            }

            if (this.TestDocument.Channels.ContainsKey("ATC"))
            {
                channel = this.TestDocument.Channels["ATC"];
            }

            return channel;
        }

        /// <summary>
        /// Gets the parameters for trigger method.
        /// </summary>
        /// <param name="testDocument">The test document.</param>
        /// <param name="parameters">The parameters.</param>
        /// <param name="moveVector">The move vector.</param>
        /// <param name="homePos">The home position.</param>
        /// <param name="dynamicCulture">The dynamic culture.</param>
        private void GetParametersForTriggerMethod(ITestDocument testDocument, List<NameValuePair> parameters, string moveVector, string homePos, CultureInfo dynamicCulture)
        {
            if (testDocument.Method.TriggerMethod != null)
            {
                foreach (KeyValuePair<string, object> triggerMethodProperties in testDocument.Method.TriggerMethod.Properties)
                {
                    string parameterValue = string.Empty;
                    if (triggerMethodProperties.Value is Measurement)
                    {
                        Measurement reading = (Measurement)triggerMethodProperties.Value;
                        // Null measurements are skipped entirely, so they produce no row.
                        if (reading == Measurement.Null)
                        {
                            continue;
                        }
                        
                        parameterValue = this.GetParameterValueFromMeasurement(testDocument, dynamicCulture, reading);
                    }

                    // The value is localised as a resource key. Values that are neither
                    // Measurement, string nor double still get a row, with an empty value.
                    if (triggerMethodProperties.Value is string)
                    {
                        parameterValue = this.m_stringService.TryGetLocalisedString(triggerMethodProperties.Value.ToString());
                    }

                    if (triggerMethodProperties.Value is double)
                    {
                        parameterValue = ((double)triggerMethodProperties.Value).ToString(dynamicCulture);
                    }

                    parameters.Add(new NameValuePair { Name = this.m_stringService.TryGetLocalisedString(triggerMethodProperties.Key), Value = parameterValue });
                }
            }
        }

        /// <summary>
        /// Gets the parameter value from measurement.
        /// </summary>
        /// <param name="testDocument">The test document.</param>
        /// <param name="dynamicCulture">The dynamic culture.</param>
        /// <param name="reading">The reading.</param>
        /// <returns>The parameter value.</returns>
        private string GetParameterValueFromMeasurement(ITestDocument testDocument, CultureInfo dynamicCulture, Measurement reading)
        {
            // Set the value to string based on whether it is targetunits or not.
            string parameterValue;
            IUnit targetUnit;
            int targetRes;
            bool isPseudoTest = testDocument.Method.TargetInfo.ContainsPseudoTargets;
            // A reading is treated as a target quantity when its dimension equals that of the
            // document's target unit. Such a reading is shown in the target unit at target
            // resolution.
            if (this.IsBasedOnTargetUnits(reading, out targetUnit, out targetRes))
            {
                // Pseudo-target tests show target-dimension readings in the linear unit from
                // settings instead of the document's target unit.
                if (isPseudoTest)
                {
                    IUnit localUnit = this.m_unitService.FindUnit(SettingsManager.Instance.TargetLinearUnit, "UT_LENGTH");
                    Measurement convertedMeasurement = reading;
                    parameterValue = convertedMeasurement.ToUnit(localUnit).ToString(targetRes, dynamicCulture) + " " + localUnit.Symbol;
                }
                else
                {
                    parameterValue = reading.ToUnit(targetUnit).ToString(targetRes, dynamicCulture) + " " + targetUnit.Symbol;
                }
            }
            else
            {
                // Other readings keep their stored unit and default formatting.
                parameterValue = reading.ToString(dynamicCulture) + " " + reading.Unit.Symbol;
            }

            return parameterValue;
        }

        /// <summary>
        /// Gets the test parameters.
        /// </summary>
        /// <param name="testDocument">The test document.</param>
        /// <param name="parameters">The parameters.</param>
        /// <param name="dynamicCulture">The dynamic culture.</param>
        private void GetTestParameters(ITestDocument testDocument, List<NameValuePair> parameters, CultureInfo dynamicCulture)
        {
            foreach (KeyValuePair<string, object> item in testDocument.Result.TestParameters)
            {
                double value = 0;
                if (item.Value is Measurement)
                {
                    Measurement reading = (Measurement)item.Value;
                    // The format is built from the reading's own resolution. For example,
                    // resolution 3 gives "f3", so 12.34567 shows as "12.346".
                    string format = string.Format("f{0}", reading.Resolution);

                    IUnit currentUnit;
                    // Readings whose dimension has a unit-change mapping are shown in the unit
                    // currently chosen in settings. Any other reading keeps its stored unit.
                    if (this.m_measurementUnitChangeService.IsMesurementInUnitChangeSupportedList(reading))
                    {
                        // Convert to current settings unit
                        currentUnit = this.m_measurementUnitChangeService.UnitNameUnitServiceMapping[reading.Unit.ParentDimension.Name]();
                    }
                    else
                    {
                        currentUnit = reading.Unit;
                    }

                    parameters.Add(new NameValuePair { Name = this.m_stringService.TryGetLocalisedString(item.Key), Value = reading.ToUnit(currentUnit).Quantity.ToString(format, dynamicCulture) + " " + currentUnit.Symbol });
                }
                else
                if (double.TryParse(item.Value.ToString(), NumberStyles.Float, CultureInfo.InvariantCulture, out value))
                {
                    parameters.Add(new NameValuePair { Name = this.m_stringService.TryGetLocalisedString(item.Key), Value = value.ToString("#.##", dynamicCulture) });
                }
                else
                {
                    // Values that are neither measurements nor numbers are treated as resource
                    // keys and shown through the localised lookup.
                    parameters.Add(new NameValuePair { Name = this.m_stringService.TryGetLocalisedString(item.Key), Value = this.m_stringService.TryGetLocalisedString(item.Value.ToString()) });
                }
            }
        }

        /// <summary>
        /// Handles the print command.
        /// </summary>
        private void HandlePrintCommand()
        {
            this.m_printService.PrintDoc(this.TestDocument as CalibrationTestDocument, false);
        }

        /// <summary>
        /// Handles the print preview.
        /// </summary>
        private void HandlePrintPreview()
        {
            this.m_printService.PrintDoc(this.TestDocument as CalibrationTestDocument, true);
        }

        /// <summary>
        ///     Handles the save command.
        /// </summary>
        private void HandleSaveCommand()
        {
            if (this.m_test.TestDoc != null)
            {
                // Notes are stored under the "TestNotes" comment key. PopulateTestComments reads
                // the same key back, lower-cased to "_testnotes", so the two names must stay in
                // step.
                if (!this.TestDocument.Comments.ContainsKey("TestNotes"))
                {
                    this.TestDocument.Comments.Add("TestNotes", this.m_testNotesValue);
                }
                else
                {
                    this.TestDocument.Comments["TestNotes"] = this.m_testNotesValue;
                }

                // The title is written back where the constructor read it: Method.Title, or Name
                // when Method.Title is null.
                if (this.m_test.TestDoc.Method.Title != null)
                {
                    this.m_test.TestDoc.Method.Title = this.m_title;
                }
                else
                {
                    this.m_test.TestDoc.Name = this.m_title;
                }

                if (this.m_test.TestDoc.Result != null)
                {
                    this.m_test.TestDoc.Result.Operator = this.m_operator;
                }

                // Machine
                if (this.m_test.TestDoc.AxesUnderTest != null)
                {
                    if (this.m_test.TestDoc.AxesUnderTest.Machine != null)
                    {
                        this.m_test.TestDoc.AxesUnderTest.Machine.Name = this.m_machineName;
                    }
                }

                // The repository is updated before the flags are reset. If Update throws, the
                // flags stay set and Save stays enabled for another attempt.
                this.m_testRepo.Update(null, this.m_test);
                
                // check if this.m_testRepo type is name equal Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.MongoRepository or
                // it's containing string mongo (case insensitive check). If so it doesn't support machine rename.
                string repoType = this.m_testRepo.ToString();
                // The machine-name notice is shown only when the repository's type name is neither
                // the listed Mongo type nor contains "mongo" in any case. Repositories with
                // "mongo" in their name therefore never show the notice, though the new name is
                // still written to the document above.
                if (this.m_machineNameChanged && repoType != "Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.MongoRepository" && !repoType.ToLower().Contains("mongo"))
                {
                    this.MachineNameInfo = this.m_stringService.GetString("MachineNameChangedInformation");
                }

                // Clearing all four flags and then raising CanExecuteChanged makes
                // IsRequiredToSaveTest return false, so the Save button disables until the next
                // edit.
                this.m_notesChanged = false;
                this.m_titleChanged = false;
                this.m_operatorChanged = false;
                this.m_machineNameChanged = false;
          
                this.SaveCommand.RaiseCanExecuteChanged();
            }
        }

        /// <summary>
        /// Determines whether [is based on target units] [the specified reading].
        /// </summary>
        /// <param name="reading">The reading.</param>
        /// <param name="targetUnit">The target unit.</param>
        /// <param name="targetRes">The target resource.</param>
        /// <returns>The result of the operation.</returns>
        private bool IsBasedOnTargetUnits(Measurement reading, out IUnit targetUnit, out int targetRes)
        {
            targetUnit = SettingsManager.Instance.GetLocalTargetUnit(this.TestDocument, out targetRes);

            // Only the parent dimension is compared, so a reading in any length unit matches a
            // length target unit.
            if (targetUnit.ParentDimension.Equals(reading.Unit.ParentDimension))
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Determines whether [is required to save test].
        /// </summary>
        /// <returns>
        /// The operation result.
        /// </returns>
        private bool IsRequiredToSaveTest()
        {
            // Save is allowed when any field has changed, but never while the notes hold invalid
            // text. One bad note blocks saving an edited title, operator or machine name as well.
            return (this.m_notesChanged || this.m_titleChanged || this.m_operatorChanged || this.m_machineNameChanged) && !this.m_notesError;
        }

        /// <summary>
        /// Called when [settings changed].
        /// </summary>
        /// <param name="obj">The get.</param>
        private void OnSettingsChanged(SettingsModelPayload obj)
        {
            if (obj != null)
            {
                // Only settings keys containing "Units" or "Locale" trigger a refresh. Other
                // settings changes leave the view as it is.
                if (obj.SettingsKey.Contains("Units") || obj.SettingsKey.Contains("Locale"))
                {
                    var settingsManager = SettingsManager.Instance;

                    // Target unit.
                    IUnit targetUnit = settingsManager.GetLocalTargetUnit(this.TestDocument, out this.m_targResolution);
                    this.TargetUnit = targetUnit.Symbol;
                   
                    // Update the channel precision as well.
                    int precision = 0;
                    ChannelInfo channelInfo = null;
                    channelInfo = this.GetChannelForTestDocument(channelInfo);

                    // When a known channel exists, the precision for its unit is written into the
                    // document's test parameters under "LblResultsPrecision". The key is added if
                    // absent and overwritten if present, so the parameter list rebuilt below shows
                    // the new precision.
                    if (channelInfo != null)
                    {
                        settingsManager.GetMeasurementUnit(channelInfo, out precision);
                        if (this.TestDocument.Result.TestParameters.ContainsKey("LblResultsPrecision"))
                        {
                            this.TestDocument.Result.TestParameters["LblResultsPrecision"] = precision;
                        }
                        else
                        {
                            this.TestDocument.Result.TestParameters.Add("LblResultsPrecision", precision);
                        }
                    }
                    
                    List<NameValuePair> dataTestInfo = new List<NameValuePair>();
                    dataTestInfo.Add(new NameValuePair { Name = this.m_stringService.TryGetLocalisedString("LblDate"), Value = this.TestDocument.Date.ToString(SettingsManager.Instance.DateTimeFormat) });
                    this.TestInfo = new CollectionView(dataTestInfo);
                    this.PopulateTestInfo();
                    // UpdateLabelsCulture re-announces every label and rebuilds all the lists, so
                    // values formatted with culture or units pick up the new settings.
                    this.UpdateLabelsCulture();
                    // The equipment view wraps the document's own equipment collection. It is not
                    // rebuilt, only refreshed, so its bound rows re-render.
                    this.TestEquipment.Refresh();
                }
            }
        }

        /// <summary>
        ///     Populates the axes configuration.
        /// </summary>
        private void PopulateAxesConfiguration()
        {
            this.AxesConfigurations = new List<MachineAxis>();
            foreach (IMachineAxis data in this.TestDocument.AxesUnderTest.Axes)
            {
                // The cast throws if the document holds an IMachineAxis that is not a MachineAxis.
                // A copy is made so the localised Kind does not overwrite the document's axis.
                MachineAxis machineAxis = (MachineAxis)data;
                MachineAxis mAxis = new MachineAxis();
                mAxis.Name = machineAxis.Name;
                mAxis.Kind = this.m_stringService.TryGetLocalisedString(machineAxis.Kind);
                mAxis.Definition = machineAxis.Definition;
                mAxis.Id = machineAxis.Id;
                this.AxesConfigurations.Add(mAxis);
            }
        }

        /// <summary>
        ///     Populates the machine info.
        /// </summary>
        private void PopulateMachineInfo()
        {
            List<NameValuePair> machineInfo = new List<NameValuePair>();
            // Machine is dereferenced without a null check here, although the constructor
            // tolerates a null machine.
            machineInfo.Add(new NameValuePair { Name = this.m_stringService.TryGetLocalisedString("LblSerialNumber"), Value = this.TestDocument.AxesUnderTest.Machine.SerialNumber });

            machineInfo.Add(new NameValuePair { Name = this.m_stringService.TryGetLocalisedString("LblAxisUnderTest"), Value = this.GetAxisTravel() });
            this.MachineInfo = new ListCollectionView(machineInfo);
        }

        /// <summary>
        ///     Populates the software info.
        /// </summary>
        private void PopulateSoftwareInfo()
        {
            List<NameValuePair> softwareInfo = new List<NameValuePair>();
            string version = string.Empty;

            softwareInfo.Add(new NameValuePair { Name = this.m_stringService.TryGetLocalisedString("LblName"), Value = this.TestDocument.SoftwareRecord.Name });

            softwareInfo.Add(new NameValuePair { Name = this.m_stringService.TryGetLocalisedString("LblAuthor"), Value = this.TestDocument.SoftwareRecord.Manufacturer });

            // A default Version (0.0) is treated as unknown and shown as an empty value.
            if (this.TestDocument.SoftwareRecord.Version != new Version())
            {
                version = this.TestDocument.SoftwareRecord.FormattedVersion;
            }

            softwareInfo.Add(new NameValuePair { Name = this.m_stringService.TryGetLocalisedString("LblVersion"), Value = version });

            this.SoftwareInfo = new CollectionView(softwareInfo);
        }

        /// <summary>
        ///     Populates the test comments.
        /// </summary>
        /// <param name="testDocument">
        ///     The test document.
        /// </param>
        private void PopulateTestComments(ITestDocument testDocument)
        {
            List<NameValuePair> testComments = new List<NameValuePair>();
            foreach (KeyValuePair<string, string> item in testDocument.Comments)
            {
                // The Angst conversion marker comment is never listed.
                if (!item.Key.Equals("AngularToStraightnesConverted"))
                {
                    // Comment keys become resource keys by prefixing "_" and lower-casing in
                    // invariant culture. For example, "TestNotes" becomes "_testnotes".
                    string nPairName = "_" + item.Key.ToLower(CultureInfo.InvariantCulture);

                    if (nPairName.Equals("_testnotes"))
                    {
                        // The notes go straight into the field, not through TestNotesValue. This
                        // avoids validation and leaves the change flags and Save untouched while
                        // loading.
                        this.m_testNotesValue = item.Value;
                        // if angst fixerd and doesn't contains angst comments then should add additional comments. 
                        // In case angst comments already added by fixer due to unit or locale change then doesn't add comments.
                        if (this.IsAngstConvertedData & !this.m_testNotesValue.Contains(this.m_stringService.GetString("LblAngstCommentValue")))
                        {
                            this.m_testNotesValue = this.m_testNotesValue + " ; " + this.m_stringService.TryGetLocalisedString("LblAngstCommentValue");
                        }

                        this.OnPropertyChanged(() => this.TestNotesValue);
                    }
                    else if (this.IsAngstConvertedData)
                    {
                        // For Angst-converted data every other comment also gets the Angst note
                        // appended for display. The stored comment is not changed.
                        testComments.Add(new NameValuePair { Name = this.m_stringService.TryGetLocalisedString(nPairName), Value = item.Value + " ; " + this.m_stringService.TryGetLocalisedString("LblAngstCommentValue") });
                    }
                    else
                    {
                        testComments.Add(new NameValuePair { Name = this.m_stringService.TryGetLocalisedString(nPairName), Value = item.Value });
                    }
                }
            }
         
            // The notes comment is shown through TestNotesValue, not in this list.
            this.TestComments = new CollectionView(testComments);
        }

        /// <summary>
        ///     Populates the test information.
        /// </summary>
        private void PopulateTestInfo()
        {
            List<NameValuePair> testInfo = new List<NameValuePair>();

            testInfo.Add(new NameValuePair { Name = this.m_stringService.TryGetLocalisedString("LblDate"), Value = this.TestDocument.Date.ToString(SettingsManager.Instance.DateTimeFormat) });

            try
            {
                // Start and stop times are the first and last of the ordered capture times. If
                // there are none, ElementAt throws and both rows are left out silently, so only
                // the date and tags appear.
                testInfo.Add(new NameValuePair { Name = this.m_stringService.TryGetLocalisedString("LblTestStartTime"), Value = this.m_captureTimeInOrder.ElementAt(0).ToString(SettingsManager.Instance.DateTimeFormat) });

                testInfo.Add(new NameValuePair { Name = this.m_stringService.TryGetLocalisedString("LblTestStopTime"), Value = this.m_captureTimeInOrder.ElementAt(this.m_captureTimeInOrder.Count() - 1).ToString(SettingsManager.Instance.DateTimeFormat) });
            }
            catch
            {
            }

            if (this.TestDocument.Tags != null)
            {
                string tags = string.Empty;
                foreach (string data in this.TestDocument.Tags)
                {
                    // Each tag is followed by " ;". For example, tags "A" and "B" give "A ;B ;".
                    // An empty tag list still adds a Tags row with an empty value.
                    tags = tags + data + " ;";
                }

                testInfo.Add(new NameValuePair { Name = this.m_stringService.TryGetLocalisedString("LblTags"), Value = tags });
            }

            this.TestInfo = new CollectionView(testInfo);
        }

        /// <summary>
        ///     Populates the test instruments.
        /// </summary>
        /// <param name="testDocument">
        ///     The test document.
        /// </param>
        private void PopulateTestInstruments(ITestDocument testDocument)
        {
            CultureInfo culture = SettingsManager.Instance.GetCurrentCulture();
            List<NameValuePair> instrumentSetting = new List<NameValuePair>();
            foreach (KeyValuePair<string, object> data in testDocument.Method.Instrument.Settings)
            {
                if (data.Value is Measurement)
                {
                    Measurement thisDataValue = (Measurement)data.Value;

                    // Measurement settings put the unit symbol in the label, for example "Name
                    // [mm]", and the bare quantity in the value.
                    instrumentSetting.Add(new NameValuePair { Name = this.m_stringService.TryGetLocalisedString(data.Key) + " [" + thisDataValue.Unit.Symbol + "]", Value = thisDataValue.Quantity.ToString(culture) });
                }
                else
                {
                    instrumentSetting.Add(new NameValuePair { Name = this.m_stringService.TryGetLocalisedString(data.Key), Value = this.m_stringService.TryGetLocalisedString(data.Value.ToString()) });
                }
            }

            this.InstrumentSettings = new CollectionView(instrumentSetting);
        }

        /// <summary>
        ///     Populates the test method.
        /// </summary>
        private void PopulateTestMethod()
        {
            string firstTarget = "0";
            string lastTarget = "0";
            string targets = string.Empty;
            string runType = string.Empty;
            int targetRes = 0;
            IUnit targetUnit = SettingsManager.Instance.GetLocalTargetUnit(this.TestDocument, out targetRes);
            CultureInfo dynamicCulture = SettingsManager.Instance.GetCurrentCulture();

            List<NameValuePair> testMethodList = new List<NameValuePair>();

            // Flatness tests get an empty method list. None of the target, sequence or averaging
            // rows are added for them.
            if (!this.TestDocument.Channels.ContainsKey("Flatness"))
            {
                if (this.TestDocument.Method.TargetInfo.NumberOfTargets > 0)
                {
                    // With pseudo targets the range is shown as target indices rather than
                    // positions. For example, 5 targets give first "1" and last "5", and the unit
                    // goes in the label instead of the value.
                    if (this.TestDocument.Method.TargetInfo.ContainsPseudoTargets)
                    {
                        // Default value
                        firstTarget = "1";
                        lastTarget = this.TestDocument.Method.TargetInfo.Targets.Count.ToString();
                    }
                    else
                    {
                        Measurement thisTarget = this.TestDocument.Method.TargetInfo.Targets[0];
                        firstTarget = thisTarget.ToUnit(targetUnit).ToString(targetRes, dynamicCulture);

                        // The last target is taken at NumberOfTargets - 1. This relies on
                        // NumberOfTargets matching the length of the Targets list.
                        Measurement lastDataValue = this.TestDocument.Method.TargetInfo.Targets[this.TestDocument.Method.TargetInfo.NumberOfTargets - 1];
                        lastTarget = lastDataValue.ToUnit(targetUnit).ToString(targetRes, dynamicCulture);
                    }
                }

                runType = this.SetRunDirectioAndPseudoTargetType(ref targets, targetRes, targetUnit, dynamicCulture, testMethodList);

                // Add additional information
                testMethodList.Add(new NameValuePair { Name = this.m_stringService.TryGetLocalisedString("LblTargetSequence"), Value = this.m_stringService.TryGetLocalisedString("_" + this.TestDocument.Method.TargetInfo.TargetSequenceKind.ToString().ToLower(CultureInfo.InvariantCulture)) });
                testMethodList.Add(new NameValuePair { Name = this.m_stringService.TryGetLocalisedString("LblRunSequence"), Value = this.m_stringService.TryGetLocalisedString("_" + this.TestDocument.Method.TargetInfo.RunSequenceKind.ToString().ToLower(CultureInfo.InvariantCulture)) });
                testMethodList.Add(new NameValuePair { Name = this.m_stringService.TryGetLocalisedString("RunType"), Value = runType });

                if (this.TestDocument.Method.TargetInfo.ContainsPseudoTargets)
                {
                    testMethodList.Add(new NameValuePair { Name = this.m_stringService.TryGetLocalisedString("LblFirstTarget") + " [" + this.TargetUnit + "]", Value = firstTarget });
                    testMethodList.Add(new NameValuePair { Name = this.m_stringService.TryGetLocalisedString("LblLastTarget") + " [" + this.TargetUnit + "]", Value = lastTarget });
                }
                else
                {
                    testMethodList.Add(new NameValuePair { Name = this.m_stringService.TryGetLocalisedString("LblFirstTarget"), Value = firstTarget + " " + this.TargetUnit });
                    testMethodList.Add(new NameValuePair { Name = this.m_stringService.TryGetLocalisedString("LblLastTarget"), Value = lastTarget + " " + this.TargetUnit });
                }

                if (!this.TestDocument.Method.TargetInfo.ContainsPseudoTargets)
                {
                    testMethodList.Add(new NameValuePair { Name = this.m_stringService.TryGetLocalisedString("LblTargets") + " [" + this.TargetUnit + "]", Value = targets });
                }

                testMethodList.Add(new NameValuePair { Name = this.m_stringService.TryGetLocalisedString("LblTargetsPerRun"), Value = this.TestDocument.Method.TargetInfo.NumberOfTargets.ToString(CultureInfo.InvariantCulture) });
                testMethodList.Add(new NameValuePair { Name = this.m_stringService.TryGetLocalisedString("LblNoOfRuns"), Value = this.TestDocument.Method.TargetInfo.NumberOfRuns.ToString(CultureInfo.InvariantCulture) });

                // An AveragingPeriod that throws InvalidOperationException when read leaves out
                // the averaging row. The other rows are kept.
                try
                {
                    string averageTarget = this.TestDocument.Method.AveragingPeriod.ToString(CultureInfo.InvariantCulture);
                    string averageTargetUnit = this.TestDocument.Method.AveragingPeriod.Unit.Symbol;
                    testMethodList.Add(new NameValuePair { Name = this.m_stringService.TryGetLocalisedString("LblAveragingPeriod"), Value = averageTarget + " " + averageTargetUnit });
                }
                catch (InvalidOperationException)
                {
                }
            }

            this.TestMethodInfo = new CollectionView(testMethodList);
        }

        /// <summary>
        /// Sets the run directio and pseudo target type.
        /// </summary>
        /// <param name="targets">The targets.</param>
        /// <param name="targetRes">The target resource.</param>
        /// <param name="targetUnit">The target unit.</param>
        /// <param name="dynamicCulture">The dynamic culture.</param>
        /// <param name="testMethodList">The test method list.</param>
        /// <returns>The result of the operation.</returns>
        private string SetRunDirectioAndPseudoTargetType(ref string targets, int targetRes, IUnit targetUnit, CultureInfo dynamicCulture, List<NameValuePair> testMethodList)
        {
            string runType;
            if (this.TestDocument.Method.TargetInfo.IsBidirectional)
            {
                runType = this.m_stringService.TryGetLocalisedString("RunTypeBidirectional");
            }
            else
            {
                runType = this.m_stringService.TryGetLocalisedString("RunTypeUnidirectional");
            }

            // Pseudo-target tests get a Yes/No row instead of a target list. The targets string
            // stays empty, and PopulateTestMethod then omits the Targets row.
            if (this.TestDocument.Method.TargetInfo.ContainsPseudoTargets)
            {
                testMethodList.Add(new NameValuePair { Name = this.m_stringService.TryGetLocalisedString("PseudoTargets"), Value = this.ConvertBoolToYesNo() });
            }
            else
            {
                for (int i = 0; i < this.TestDocument.Method.TargetInfo.Targets.Count; i++)
                {
                    Measurement target = this.TestDocument.Method.TargetInfo.Targets[i];
                    // Targets are joined with two spaces and no trailing separator. For example,
                    // three targets at resolution 1 give "0.0  100.0  200.0".
                    targets = targets + target.ToUnit(targetUnit).ToString(targetRes, dynamicCulture);
                    if (i < this.TestDocument.Method.TargetInfo.Targets.Count - 1)
                    {
                        targets = targets + "  ";
                    }
                }
            }

            return runType;
        }

        /// <summary>
        ///     Populates the test parameters.
        /// </summary>
        /// <param name="testDocument">
        ///     The test document.
        /// </param>
        private void PopulateTestParams(ITestDocument testDocument)
        {
            List<NameValuePair> parameters = new List<NameValuePair>();
            string moveVector = string.Empty;
            string homePos = string.Empty;

            // Get the culture to display the test parameters info on report
            CultureInfo dynamicCulture = SettingsManager.Instance.GetCurrentCulture();

            // Test Parameters
            this.GetTestParameters(testDocument, parameters, dynamicCulture);

            // The overrun row appears only when the overrun has a unit.
            if (testDocument.Method.Overrun.Unit != null)
            {
                parameters.Add(new NameValuePair { Name = this.m_stringService.TryGetLocalisedString("LblOverrun") + " [" + testDocument.Method.Overrun.Unit.Symbol + "]", Value = testDocument.Method.Overrun.Quantity.ToString(dynamicCulture) });
            }

            if (testDocument.Method.MoveVector != null)
            {
                foreach (double mPair in testDocument.Method.MoveVector)
                {
                    moveVector = moveVector + mPair.ToString(dynamicCulture) + "; ";
                }
            }

            if (testDocument.Method.HomePosition != null)
            {
                foreach (KeyValuePair<string, Measurement> position in testDocument.Method.HomePosition)
                {
                    homePos = homePos + position.Key + "=" + position.Value.Quantity.ToString(dynamicCulture) + "; ";
                }
            }

            // Trigger method properties are appended after the test parameters and the overrun
            // row, so they always come last in the list.
            this.GetParametersForTriggerMethod(testDocument, parameters, moveVector, homePos, dynamicCulture);
            this.TestParameters = new CollectionView(parameters);
        }

        /// <summary>
        ///     Updates the labels culture.
        /// </summary>
        private void UpdateLabelsCulture()
        {
            this.OnPropertyChanged(() => this.LblModel);
            this.OnPropertyChanged(() => this.LblSerialNumber);
            this.OnPropertyChanged(() => this.LblAxesConfiguration);

            // Test Info
            this.OnPropertyChanged(() => this.LblNotes);
            this.OnPropertyChanged(() => this.LblTags);

            // Test Equipment
            this.OnPropertyChanged(() => this.LblManufacturer);
            this.OnPropertyChanged(() => this.LblCalibrationDate);
            this.OnPropertyChanged(() => this.LblCertificateNo);
            this.OnPropertyChanged(() => this.LblOrganization);

            // Instrument Setting
            this.OnPropertyChanged(() => this.LblInstrumentSettings);

            // Test Parameters
            this.OnPropertyChanged(() => this.LblTestParameters);

            // Test Equipment
            this.OnPropertyChanged(() => this.LblTestEquipment);

            // Software Info
            this.OnPropertyChanged(() => this.LblSoftwareInfo);

            // Test Method
            this.OnPropertyChanged(() => this.LblTestMethod);

            // Machine Info
            this.OnPropertyChanged(() => this.LblMachineInfo);

            // Test Info
            this.OnPropertyChanged(() => this.LblTestInfo);

            // Test Notes.
            this.OnPropertyChanged(() => this.LblTestNotesName);

            // Title.
            this.OnPropertyChanged(() => this.LblTitle);

            // Operator.
            this.OnPropertyChanged(() => this.LblOperator);

            // Software name
            this.OnPropertyChanged(() => this.LblName);

           // The lists are rebuilt as new view objects, so each one is re-announced below.
           // Bindings keep the old views until they are notified.
           this.PopulateTestInfo();
           this.PopulateMachineInfo();
           this.PopulateTestMethod();
           this.PopulateAxesConfiguration();
           this.PopulateSoftwareInfo();
           this.PopulateTestParams(this.TestDocument);
           this.PopulateTestInstruments(this.TestDocument);
           this.PopulateTestComments(this.TestDocument);

            this.OnPropertyChanged(() => this.TestInfo);
            this.OnPropertyChanged(() => this.MachineInfo);
            this.OnPropertyChanged(() => this.TestMethodInfo);
            this.OnPropertyChanged(() => this.AxesConfigurations);
            this.OnPropertyChanged(() => this.TestParameters);
            this.OnPropertyChanged(() => this.InstrumentSettings);
            this.OnPropertyChanged(() => this.TestComments);
            this.OnPropertyChanged(() => this.SoftwareInfo);         
        }

        /// <summary>
        ///     Validates the notes text.
        /// </summary>
        /// <param name="testNotes">
        ///     The test notes.
        /// </param>
        /// <exception cref="InvalidInputException">
        ///     Thrown if provide input is Invalid
        /// </exception>
        private void ValidateNotesText(string testNotes)
        {
            // Null or empty notes pass. Any text containing "::" is rejected, for example "a::b".
            // The thrown message ends in " ::" so the user sees the forbidden sequence.
            if (!string.IsNullOrEmpty(testNotes)  && testNotes.Contains("::"))
            {
                throw new InvalidInputException(this.m_stringService.GetString("ErrorInvalidText") + " ::");
            }
        }
    }
}
