using Meltazo.Calibration.Jalvifen.ViewModels;
using Meltazo.Calibration.Jalvifen.Views.Commands;
using System;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Controls;

namespace Meltazo.Calibration.Jalvifen.Views.TestView
{
    /// <summary>
    /// Interaction logic for EditMachineAxisDefinitionView.xaml
    /// </summary>
    public partial class EditMachineAxisDefinitionView
    {
        private StartTestCommand m_startCommand;
        private SaveTestMethodCommand m_saveTestMethodCommand;
        private int m_errorCount;

        /// <summary>
        /// This methods initializes an instance of this class 
        /// </summary>
        /// <param name="viewModel">The view model for this instance</param>
        /// <param name="startCommand">The command to start capturing data for the test</param>
        /// <param name="canNavigate">Can the test layout node links be navigated</param>
        /// <param name="saveTestMethodCommand">The command to save the test method</param> 
        /// <param name="canNavigateToCapture">Can the test capture and results page be navigated to</param>
        /// <param name="canNavigateToAlign">Can the test alignment page be navigated to</param>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "5")]
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "4")]
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "3")]
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "2")]
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "1")]
        public EditMachineAxisDefinitionView(MachineInformationViewModel viewModel, StartTestCommand startCommand,
                                             CanNavigateBetweenTestLayoutNodesCommand canNavigate, SaveTestMethodCommand saveTestMethodCommand,
                                             CanNavigateToCaptureCommand canNavigateToCapture, CanNavigateToAlignCommand canNavigateToAlign)
        {
            Guard.ArgumentNotNull(viewModel);
            Guard.ArgumentNotNull(startCommand);
            Guard.ArgumentNotNull(saveTestMethodCommand);
            Guard.ArgumentNotNull(canNavigate);
            Guard.ArgumentNotNull(canNavigateToAlign);

            InitializeComponent();
            this.DataContext = viewModel;
            // All five commands share one predicate, so a single outstanding error disables
            // navigation, capture, alignment, start and save together.
            canNavigate.Register(CanStart);
            // canNavigateToCapture is used without its own guard, so a null here throws a
            // NullReferenceException rather than an argument error.
            canNavigateToCapture.Register(CanStart);
            canNavigateToAlign.Register(CanStart);

            m_startCommand = startCommand;
            m_startCommand.RegisterCanExecute(CanStart);

            m_saveTestMethodCommand = saveTestMethodCommand;
            m_saveTestMethodCommand.RegisterCanExecute(CanStart);

            Validation.AddErrorHandler(this, HandleError);
        }

        private bool CanStart()
        {
            // This uses <= 0 rather than == 0, so a count that drops below zero from an unmatched
            // Removed still allows starting.
            return m_errorCount <= 0;
        }

        /// <summary>
        /// Unlike the part program view, every validation error is counted here, whether or not it
        /// came from an exception.
        /// </summary>
        private void HandleError(object sender, ValidationErrorEventArgs e)
        {
            if (e.Action == ValidationErrorEventAction.Added)
            {
                this.m_errorCount++;
            }

            if (e.Action == ValidationErrorEventAction.Removed)
            {
                this.m_errorCount--;
            }

            // Only start and save are refreshed here. The navigation commands share the same
            // predicate but are not refreshed at this point.
            m_startCommand.RaiseCanExecuteChanged();
            m_saveTestMethodCommand.RaiseCanExecuteChanged();
        }

        /// <summary>
        /// The selected index is copied one way from the combo box, so the view model only learns
        /// of user selections; setting the index from the view model does not move the combo box
        /// through this handler.
        /// </summary>
        private void ChannelCombo_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            (this.DataContext as MachineInformationViewModel).SelectedChannelIndex = ChannelCombo.SelectedIndex;
        }
    }
}
