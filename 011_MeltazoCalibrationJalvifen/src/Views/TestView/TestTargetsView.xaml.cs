/*
 * Counts validation errors raised by bindings inside this view and uses the counts to gate
 * commands. Every error feeds m_startErrorCount, which IsValid checks for start, save and the
 * three navigation commands. Errors from the four target text boxes also feed m_targetErrorCount,
 * which CanEdit checks for editing targets. Each Added or Removed error event updates the counts
 * and then asks start and save to re-query.
 */
namespace Meltazo.Calibration.Jalvifen.Views.TestView
{
    using System.Diagnostics.CodeAnalysis;
    using System.Windows;
    using System.Windows.Controls;

    using Meltazo.Calibration.Jalvifen.Infrastructure;
    using Meltazo.Calibration.Jalvifen.ViewModels;
    using Meltazo.Calibration.Jalvifen.Views.Commands;

    /// <summary>
    /// Interaction logic for TestTargetsView.xaml
    /// </summary>
    public partial class TestTargetsView : UserControl
    {
        /// <summary>
        /// Errors on the four target boxes only, so it is always a subset of m_startErrorCount.
        /// </summary>
        private int m_targetErrorCount = 0;
        private StartTestCommand m_startTestCommand;
        private EditTargetsCommand m_editTargetsCommand;
        private SaveTestMethodCommand m_saveTestMethodCommand;
        /// <summary>
        /// Errors anywhere in the view; zero means the view is valid.
        /// </summary>
        private int m_startErrorCount = 0;

        /// <summary>
        /// Initializes a new instance of the <see cref="TestTargetsView"/> class.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId="2")]
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId="1")]
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId="3")]
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId="4")]
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId="5")]
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId="6")]
        public TestTargetsView(
            TestMethodViewModel viewModel,
            StartTestCommand startTestCommand,
            EditTargetsCommand editTargetsCommand,
            SaveTestMethodCommand saveTestMethodCommand,
            CanNavigateBetweenTestLayoutNodesCommand canNavigate,
            CanNavigateToCaptureCommand canNavigateToCapture,
            CanNavigateToAlignCommand canNavigateToAlign)
        {
            Guard.ArgumentNotNull(viewModel);
            Guard.ArgumentNotNull(startTestCommand);
            Guard.ArgumentNotNull(editTargetsCommand);
            Guard.ArgumentNotNull(saveTestMethodCommand);
            Guard.ArgumentNotNull(canNavigate);
            Guard.ArgumentNotNull(canNavigateToCapture);
            Guard.ArgumentNotNull(canNavigateToAlign);

            this.InitializeComponent();
            this.DataContext = viewModel;

            m_startTestCommand = startTestCommand;
            // The view passes its own predicates to the shared commands, so their enabled state
            // follows this view's error counts.
            m_startTestCommand.RegisterCanExecute(this.IsValid);

            m_editTargetsCommand = editTargetsCommand;
            m_editTargetsCommand.Register(this.CanEdit);

            m_saveTestMethodCommand = saveTestMethodCommand;
            m_saveTestMethodCommand.RegisterCanExecute(this.IsValid);

            canNavigate.Register(this.IsValid);
            canNavigateToCapture.Register(this.IsValid);
            canNavigateToAlign.Register(this.IsValid);

            // Validation.Error bubbles up from child elements whose bindings set
            // NotifyOnValidationError, so one handler on the view sees them all.
            Validation.AddErrorHandler(this, HandleError);
        }

        private bool CanEdit()
        {
            // Editing targets is blocked only by errors on the target boxes, not by errors
            // elsewhere.
            return m_targetErrorCount <= 0;
        }

        private bool IsValid()
        {
            return m_startErrorCount <= 0;
        }

        private void HandleError(object sender, ValidationErrorEventArgs e)
        {
            // For example, an invalid FirstTarget adds 1 to both counts, blocking start, save and
            // edit; an invalid non-target field adds only to m_startErrorCount, so editing targets
            // stays allowed. Clearing the error subtracts the same amounts.
            if (e.Action == ValidationErrorEventAction.Added)
            {
                m_startErrorCount++;
                if (this.IsTargetTextBox(e.OriginalSource))
                {
                    m_targetErrorCount++;
                }
            }
            else if (e.Action == ValidationErrorEventAction.Removed)
            {
                m_startErrorCount--;
                if (this.IsTargetTextBox(e.OriginalSource))
                {
                    m_targetErrorCount--;
                }
            }
            // Only start and save are told to re-query here; the edit and navigation commands are
            // not raised.
            m_startTestCommand.RaiseCanExecuteChanged();
            m_saveTestMethodCommand.RaiseCanExecuteChanged();
        }

        private bool IsTargetTextBox(object source)
        {
            // Compares by reference against the named XAML elements; e.OriginalSource is the
            // element whose binding reported the error.
            return source == FirstTarget ||
                   source == LastTarget ||
                   source == TargetInterval ||
                   source == TargetsPerRun;
        }
    }
}
