using Meltazo.Calibration.Jalvifen.ViewModels;
using Meltazo.Calibration.Jalvifen.Views.Commands;
using System;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Controls;

namespace Meltazo.Calibration.Jalvifen.Views.TestView
{
    /// <summary>
    /// Interaction logic for PartProgramView.xaml
    /// </summary>
    public partial class PartProgramView
    {
        private int m_errorCount;
        private GeneratePartProgramCommand m_generateCommand;

        /// <summary>
        /// This methods initializes an instance of this class 
        /// </summary>
        /// <param name="viewModel">The view model for this instance</param>
        /// <param name="generateCommand">The command to generate new part programs</param>
        /// <param name="canNavigate">Can the test layout view have links to other test layout nodes navigated to</param>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "1")]
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "3")]
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "2")]
        public PartProgramView(PartProgramViewModel viewModel, GeneratePartProgramCommand generateCommand, CanNavigateBetweenTestLayoutNodesCommand canNavigate)
        {
            Guard.ArgumentNotNull(viewModel);
            Guard.ArgumentNotNull(generateCommand);
            Guard.ArgumentNotNull(canNavigate);

            // The data context is set before InitializeComponent, so bindings resolve against the
            // view model as soon as they are created.
            this.DataContext = viewModel;
            InitializeComponent();

            // Navigation and generation share one predicate, so any counted error blocks both.
            canNavigate.Register(HasNoError);

            m_generateCommand = generateCommand;
            m_generateCommand.Register(HasNoError);

            Validation.AddErrorHandler(this, HandleException);
        }

        private void HandleException(object sender, ValidationErrorEventArgs e)
        {
            // Every validation error is counted, whether or not it was raised by a thrown exception.
            if (e.Error != null)
            {
                if (e.Action == ValidationErrorEventAction.Added)
                {
                    this.m_errorCount++;
                }

                if (e.Action == ValidationErrorEventAction.Removed)
                {
                    this.m_errorCount--;
                }
            }

            // This is raised even when the count is unchanged. Navigation state is not refreshed
            // here.
            m_generateCommand.RaiseCanExecuteChanged();
        }

        private bool HasNoError()
        {
            // This relies on every Added having a matching Removed; a missed Removed leaves the
            // commands blocked.
            return (this.m_errorCount == 0);
        }
    }
}
