/*
 * Lets the user apply, change or undo a zero point offset on a test's non-environmental channels.
 * The offset is set by a target position and either one run or the average of all runs. The
 * constructor builds the run list and loads the last saved offset settings into both the live
 * fields and the m_prev fields. CanApplyChanges enables the apply command only when the live
 * values differ from the saved ones and, while offsetting is on, no input error is recorded.
 * Applying hands the work to DataOffsetter, which either offsets or undoes, and then sets
 * RequestViewClose.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Windows.Data;
using System.Windows.Input;
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.Mvvm;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Unity.Utility;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Maths;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.TestExplorer.ViewModels
{
    /// <summary>
    /// View model for applying or undoing a zero point offset on a test.
    /// </summary>
    public class ZeroPointOffsetViewModel : BindableBase, ICloseableView
    {
        #region Fields

        private DelegateCommand m_applyChangesCommand;
        /// <summary>
        /// The user's choice of whether the offset should be in effect. CanApplyChanges compares it
        /// with m_previouslyAppliedOffset to detect a switch between applying and undoing.
        /// </summary>
        private bool m_applyZeroPointOffset;

        private string m_channel;

        private DelegateCommand m_closeCommand;

        private IEventAggregator m_evtAggregator;

        private bool m_isUsingAveraging;

        /// <summary>
        /// Inclusive bounds set by SetMinMaxTargetPosition. They hold quantities in the local
        /// target unit, or position numbers starting at 1 when the test has pseudo targets.
        /// </summary>
        private double m_maxTargetPos;

        private string m_measurementUnit;

        private double m_minTargetPos;

        private double m_position;
        /// <summary>
        /// The m_prev fields hold the values loaded from the test result when the view opens.
        /// CanApplyChanges compares the live fields with them, and nothing here updates them
        /// afterwards.
        /// </summary>
        private bool m_previouslyAppliedOffset;
        private bool m_prevIsUsingAveraging;
        private double m_prevPosition;
        private int m_prevRunNumber;
        private bool m_requestViewClose;

        /// <summary>
        /// Zero-based run index. It is one less than the run's position in m_runs, because the
        /// average entry comes first.
        /// </summary>
        private int m_runNumber;
        private ListCollectionView m_runs;
        private ITestDocument m_test;

        /// <summary>
        /// Keys of properties whose last input failed validation. Only whether a key is present and
        /// the count are read; the bool values are not.
        /// </summary>
        private IDictionary<string, bool> m_valErrors;
        private IStringService m_stringService;

        #endregion Fields

        #region Constructors

        public ZeroPointOffsetViewModel(ITestDocument test, string channel, IEventAggregator eventAggregator, IStringService stringService)
        {
            Guard.ArgumentNotNull(test, "test");
            Guard.ArgumentNotNull(eventAggregator, "eventAggregator");
            Guard.ArgumentNotNull(stringService, "stringService");

            this.m_test = test;
            this.m_channel = channel;
            this.m_stringService = stringService;

            this.m_valErrors = new Dictionary<string, bool>();

            this.m_evtAggregator = eventAggregator;

            this.m_applyChangesCommand = new DelegateCommand(this.HandleApplyChangesCommand, this.CanApplyChanges);
            this.m_closeCommand = new DelegateCommand(this.CloseView);

            // PopulateRunSelection must run first, because PopulateLastSavedData looks up the
            // saved run in m_runs and moves its current position.
            this.PopulateRunSelection(test);
            this.PopulateLastSavedData();

            // No input has been validated yet, so m_valErrors is empty here. The result depends
            // only on whether the result holds a saved Zero_point_offset_amount.
            this.m_previouslyAppliedOffset = this.CanUndoOffset();
            // Goes through the property, so the command's CanExecute is re-raised only when the
            // saved state is true.
            this.ApplyZeroPointOffset = this.m_previouslyAppliedOffset;

            // Subscribed after the saved run has been selected, so that initial move does not pass
            // through Runs_CurrentChanged.
            this.m_runs.CurrentChanged += this.Runs_CurrentChanged;
        }

        #endregion Constructors

        #region Properties

        /// <summary>
        /// Gets the apply changes command.
        /// </summary>
        /// <value>
        /// The apply changes command.
        /// </value>
        public ICommand ApplyChangesCommand
        {
            get
            {
                return this.m_applyChangesCommand;
            }
        }

        public bool ApplyZeroPointOffset
        {
            get { return this.m_applyZeroPointOffset; }
            set
            {
                if (value != this.m_applyZeroPointOffset)
                {
                    this.m_applyZeroPointOffset = value;
                    this.OnPropertyChanged(() => this.ApplyZeroPointOffset);
                    // Toggling this changes which differences and errors CanApplyChanges takes
                    // into account, so the command must be re-queried.
                    this.m_applyChangesCommand.RaiseCanExecuteChanged();
                }
            }
        }

        /// <summary>
        /// Gets or sets the close command.
        /// </summary>
        /// <value>The close command.</value>
        public DelegateCommand CloseCommand
        {
            get
            {
                return this.m_closeCommand;
            }

            set
            {
                this.m_closeCommand = value;
            }
        }

        /// <summary>
        /// HandleApplyChangesCommand sets this after both the offset and the undo path. It means an
        /// apply or undo ran, not that an offset is now in effect.
        /// </summary>
        public bool IsZeroPointOffsetApplied { get; private set; }

        /// <summary>
        /// Gets or sets the zero point offset position as text.
        /// </summary>
        public string Position
        {
            get
            {
                // Uses the same culture as the parse in the setter, so the displayed text
                // round-trips.
                return this.m_position.ToString(CultureInfo.CurrentCulture);
            }
            set
            {
                double val = 0;
                // NumberStyles.Float allows a sign, a decimal point and an exponent but no group
                // separators. In a culture that uses a comma for decimals, "1.5" fails here and
                // gives ErrorInvalidNumber.
                if (double.TryParse(value, NumberStyles.Float, CultureInfo.CurrentCulture, out val))
                {
                    if (this.IsWithinTargetBounds(val))
                    {
                        this.RemoveError("Position");
                        this.m_position = val;
                        this.OnPropertyChanged(() => this.Position);
                        this.m_applyChangesCommand.RaiseCanExecuteChanged();
                    }
                    else
                    {
                        // m_position is left unchanged, so the getter keeps returning the last
                        // accepted value. The recorded error disables apply while offsetting is
                        // on, and the exception carries the localized message to the caller.
                        this.AddError("Position");
                        this.OnPropertyChanged(() => this.Position);
                        this.m_applyChangesCommand.RaiseCanExecuteChanged();
                        throw new InvalidOperationException(m_stringService.GetString("ErrorOutOfBoundsPosition"));
                    }
                }
                else
                {
                    this.AddError("Position");
                    this.OnPropertyChanged(() => this.Position);
                    this.m_applyChangesCommand.RaiseCanExecuteChanged();
                    throw new InvalidOperationException(m_stringService.GetString("ErrorInvalidNumber"));
                }
            }
        }

        public bool RequestViewClose
        {
            get
            {
                return this.m_requestViewClose;
            }
            set
            {
                this.m_requestViewClose = value;
                // Raised on every set, even when the value is unchanged.
                this.OnPropertyChanged(() => this.RequestViewClose);
            }
        }

        public int RunNumber
        {
            get { return this.m_runNumber; }
            set
            {
                this.m_runNumber = value;
                this.OnPropertyChanged(() => this.RunNumber);
            }
        }

        public ICollectionView Runs
        {
            get { return this.m_runs; }
        }

        public string TargetUnit
        {
            get { return this.m_measurementUnit; }
            set
            {
                this.m_measurementUnit = value;
                this.OnPropertyChanged(() => this.TargetUnit);
            }
        }

        public string Title
        {
            get
            {
                return "Zero point offset";
            }
        }

        #endregion Properties

        #region Public Methods

        public void HandleApplyChangesCommand()
        {
            // The checkbox chooses the path: ticked recalculates the offset from the current run
            // and position, unticked removes any existing offset.
            if (this.m_applyZeroPointOffset)
            {
                this.OffsetData();
            }
            else
            {
                this.UndoOffsetting();
            }

            this.IsZeroPointOffsetApplied = true;
        }

        #endregion Public Methods

        #region Private Methods

        private void AddError(string key)
        {
            if (!this.m_valErrors.ContainsKey(key))
            {
                this.m_valErrors.Add(key, true);
            }
        }

        /// <summary>
        /// Example: a saved offset on run 2 gives m_prevRunNumber 1. Choosing run 3 sets
        /// m_runNumber to 2, so a change exists and apply is enabled if no errors are recorded.
        /// With the box unticked and nothing previously applied, the result is false.
        /// </summary>
        private bool CanApplyChanges()
        {
            var changeExists = false;
            var invalidState = false;

            if (this.m_applyZeroPointOffset != this.m_previouslyAppliedOffset)
            {
                changeExists = true;
            }

            if (this.m_applyZeroPointOffset) // if we even want to apply the offset - perf saving
            {
                // changes which will lead to new zero point offset to be calculated
                if (this.m_isUsingAveraging != this.m_prevIsUsingAveraging)
                {
                    changeExists = true;
                }

                if (this.m_runNumber != this.m_prevRunNumber)
                {
                    changeExists = true;
                }

                if (this.m_position != this.m_prevPosition)
                {
                    // Exact double comparison. When no position was saved, m_prevPosition stays 0,
                    // so a default position other than 0 already counts as a change once the box
                    // is ticked.
                    changeExists = true;
                }

                // Errors are checked only when applying. Unticking to undo a saved offset stays
                // enabled even if the Position text is invalid.
                if (this.m_valErrors.Count > 0)
                {
                    invalidState = true;
                }
            }

            return !invalidState && changeExists;
        }

        private bool CanUndoOffset()
        {
            // Reports whether the test result already holds a saved offset amount, and is true
            // only when no validation error is recorded.
            return this.m_test != null
                                    && this.m_valErrors.Count == 0
                                    && this.m_test.Result.TestParameters.ContainsKey("Zero_point_offset_amount");
        }

        private void CloseView()
        {
            this.RequestViewClose = true;
        }

        /// <summary>
        /// Turns a saved run string into a zero-based run index and puts its row in m_runs in
        /// listIndex. Example: a string at row 3 returns 2 with listIndex 3. The average row 0
        /// returns 0 with listIndex 0.
        /// </summary>
        private int GetRunNumberFromString(string runNum, out int listIndex)
        {
            var runZeroBasedIndex = 0;
            listIndex = runZeroBasedIndex;

            if (this.m_runs.Contains(runNum))
            {
                runZeroBasedIndex = this.m_runs.IndexOf(runNum);
                listIndex = runZeroBasedIndex;

                // the first item is the average selection - skip it
                if (runZeroBasedIndex > 0)
                {
                    runZeroBasedIndex = runZeroBasedIndex - 1;
                }
            }
            else
            {
                // Fallback for strings that match run.ToString() without the label argument. Run i
                // gives listIndex i + 1. If nothing matches, both results stay 0, which selects
                // the average entry.
                var i = 0;

                if (this.m_test != null)
                {
                    foreach (TestRun run in this.m_test.Result.Runs)
                    {
                        if (runNum.Equals(run.ToString()))
                        {
                            runZeroBasedIndex = i;
                            listIndex = runZeroBasedIndex + 1;
                            break;
                        }

                        i++;
                    }
                }
            }

            return runZeroBasedIndex;
        }

        private bool IsWithinTargetBounds(double val)
        {
            // Both ends are inclusive, so a value equal to the first or last target is accepted.
            if (val >= this.m_minTargetPos && val <= this.m_maxTargetPos)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Only non-environmental channels are offset. Channels is read through
        /// CalibrationTestDocument, so m_test is expected to be of that type here.
        /// </summary>
        private void OffsetData()
        {
            // get all channels which are not environmental ('Environment' measurement type), because we shoudln't adjust those
            var channels =
                (this.m_test as Meltazo.Calibration.Valrevia.Model.Test.CalibrationTestDocument)
                    .Channels.Where((ch) => 
                        {
                            return ! ChannelLibrary.IsEnvironmentalChannel(ch.Value);
                        })
                    .Select((ch) => { return ch.Key; });

            this.OffsetDataFor(channels.ToList());

            this.RequestViewClose = true;
        }

        private void OffsetDataFor(IList<string> measurementChannels)
        {
            var offseter = new DataOffsetter(this.m_test, measurementChannels);

            // convert the position in the unit the user has selected
            int precision;
            // m_position is held in the user's local target unit. It is converted below to the
            // test method's own target unit before being passed to DataOffsetter.
            var inputMeasurement = new Measurement(this.m_position, SettingsManager.Instance.GetLocalTargetUnit(this.m_test, out precision));
            
            if (this.m_isUsingAveraging)
            {
                // RunNumber and m_channel are passed in both modes. With averaging, RunNumber
                // keeps the last single run chosen, or the saved one.
                offseter.OffsetZeroPoint(ZeroPointOffsetTypes.AverageRuns, inputMeasurement.ToUnit(this.m_test.Method.TargetInfo.TargetUnit).Quantity, this.RunNumber, this.m_channel);
            }
            else
            {
                offseter.OffsetZeroPoint(ZeroPointOffsetTypes.SingleRun, inputMeasurement.ToUnit(this.m_test.Method.TargetInfo.TargetUnit).Quantity, this.RunNumber, this.m_channel);
}
        }

        /// <summary>
        /// Loads the saved unit, position, offset type and run into both the live and m_prev
        /// fields, so CanApplyChanges starts out with no change. The bounds are set last, in the
        /// same local unit.
        /// </summary>
        private void PopulateLastSavedData()
        {
            int precision;

            var u = SettingsManager.Instance.GetLocalTargetUnit(this.m_test, out precision);

            // simply use the local target unit from the settings manager - either user selected or global as defined in the user settings for a test
            this.TargetUnit = u.Symbol;

            if (this.m_test.Result.TestParameters.ContainsKey("Zero_point_offset_position"))
            {
                // The position is stored in the test's target unit. Converting it to u makes it
                // match what the user edits and the bounds.
                var measurement = this.m_test.Result.GetParam<Measurement>("Zero_point_offset_position");

                // position is saved based on the test target unit, as when autoapplying - that's what is needed
                this.m_position = measurement.ToUnit(u).Quantity;
                
                this.m_prevPosition = this.m_position;
            }
            else
            {
                // if we have intermediate target flows - set the first position to 1
                if (this.m_test.Method.TargetInfo.ContainsPseudoTargets && this.m_test.Method.TargetInfo.Targets.Count > 0)
                {
                    // With pseudo targets, positions are numbers rather than quantities, and 1 is
                    // the lowest bound set by SetMinMaxTargetPosition.
                    this.m_position = 1;
                }
                else
                {
                    // if users have not saved the position for the test, we use the first position by default
                    this.m_position = this.m_test.Method.TargetInfo.Targets[0].ToUnit(u).Quantity;
                }
            }

            if (this.m_test.Result.TestParameters.ContainsKey("Zero_point_offset_type"))
            {
                var offType = this.m_test.Result.GetParam<string>("Zero_point_offset_type").Trim();
                // Only the exact text AverageRuns, after trimming, selects averaging. Any other
                // value means a single run.
                this.m_prevIsUsingAveraging = offType == "AverageRuns" ? true : false;
            }
            else
            {
                this.m_prevIsUsingAveraging = false;
            }

            this.m_isUsingAveraging = this.m_prevIsUsingAveraging;

            if (this.m_test.Result.TestParameters.ContainsKey("Zero_point_offset_run"))
            {
                var run = this.m_test.Result.GetParam<string>("Zero_point_offset_run");

                int idx = 0;
                // idx is the row in m_runs, which is one more than the run index because the
                // average row comes first.
                this.m_prevRunNumber = this.GetRunNumberFromString(run, out idx);

                this.m_runs.MoveCurrentToPosition(idx);
            }
            else
            {
                this.m_prevRunNumber = 0;
                // Row 0 is the average entry. Note that m_prevIsUsingAveraging may still be false
                // here.
                this.m_runs.MoveCurrentToPosition(this.m_prevRunNumber);
            }

            this.m_runNumber = this.m_prevRunNumber;

            this.SetMinMaxTargetPosition(u);
        }

        private void SetMinMaxTargetPosition(IUnit targUnit)
        {
            //
            // set the min and max possible values for the target position
            //
            if (this.m_test.Method.TargetInfo.ContainsPseudoTargets)
            {
                this.m_minTargetPos = 1;
                // Example: 5 targets and 3 runs give bounds 1 to 15, and 1 to 30 when the test is
                // bidirectional.
                this.m_maxTargetPos = (this.m_test.Method.TargetInfo.Targets.Count * this.m_test.Method.TargetInfo.NumberOfRuns);

                // different bounds for clockwise/anticlockwise
                if (this.m_test.Method.TargetInfo.IsBidirectional)
                {
                    this.m_maxTargetPos = 2 * this.m_maxTargetPos;
                }
            }
            else
            {
                // Min and Max cover tests whose targets descend, where the first target is larger
                // than the last.
                this.m_minTargetPos = Math.Min(this.m_test.Method.TargetInfo.FirstTarget.Quantity, this.m_test.Method.TargetInfo.LastTarget.Quantity);
                // Converted into the local unit so the bounds compare directly with m_position.
                this.m_minTargetPos = new Measurement(this.m_minTargetPos, this.m_test.Method.TargetInfo.TargetUnit).ToUnit(targUnit).Quantity;
                this.m_maxTargetPos = Math.Max(this.m_test.Method.TargetInfo.FirstTarget.Quantity, this.m_test.Method.TargetInfo.LastTarget.Quantity);
                this.m_maxTargetPos = new Measurement(this.m_maxTargetPos, this.m_test.Method.TargetInfo.TargetUnit).ToUnit(targUnit).Quantity;
            }
        }

        /// <summary>
        /// Row 0 is the localized average label and row i + 1 is run i. GetRunNumberFromString and
        /// Runs_CurrentChanged rely on that offset of one.
        /// </summary>
        private void PopulateRunSelection(ITestDocument test)
        {
            var runNames = new List<string>();

            // add the "average" options in the combobox
            runNames.Add(m_stringService.GetString("AverageRuns"));

            // iterate through each run and add the string representation for that run, which is displayed to the user
            foreach (TestRun run in test.Result.Runs)
            {
                string lblRun = m_stringService.GetSettingsCultureString("LblRuns");

                // Each run is labelled with the settings-culture run label, and that text is what
                // a saved run string is first matched against.
                runNames.Add(run.ToString(lblRun));
            }

            this.m_runs = new ListCollectionView(runNames);
        }

        private void RemoveError(string key)
        {
            if (this.m_valErrors.ContainsKey(key))
            {
                this.m_valErrors.Remove(key);
            }
        }

        private void Runs_CurrentChanged(object sender, EventArgs e)
        {
            // Row 0 switches to averaging without touching RunNumber. Any other row selects run
            // row - 1; for example, row 3 gives run 2.
            if (this.m_runs.CurrentPosition == 0)
            {
                this.m_isUsingAveraging = true;
            }
            else
            {
                this.m_isUsingAveraging = false;
                this.RunNumber = this.m_runs.CurrentPosition - 1;
            }

            this.m_applyChangesCommand.RaiseCanExecuteChanged();
        }

        /// <summary>
        /// Removes the offset from every non-environmental channel, then closes the view. The event
        /// published next uses the Units key, so subscribers know settings-dependent data has
        /// changed.
        /// </summary>
        private void UndoOffsetting()
        {
            // get all channels which are not environmental ('Environment' measurement type), because we shoudln't adjust those
            var channels =
                this.m_test.Channels.Where(ch => !ChannelLibrary.IsEnvironmentalChannel(ch.Value))
                .Select(ch => ch.Key);

            DataOffsetter offseter = new DataOffsetter(this.m_test, channels.ToList());
            offseter.UndoOffset();

            this.RequestViewClose = true;

            if (this.m_evtAggregator != null)
            {
                this.m_evtAggregator.GetEvent<SettingsChangedEvent>().Publish(new SettingsModelPayload() { SettingsKey = "Units" });
            }
        }

        #endregion Private Methods
    }
}
