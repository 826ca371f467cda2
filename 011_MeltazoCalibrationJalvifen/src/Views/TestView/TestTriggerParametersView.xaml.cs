/*
 * Uses a single validation error count for the trigger parameter fields to gate the start, save
 * and three navigation commands, like the targets view but without a separate target count. It
 * also subscribes to the theme-changed event, which ThemeHandler.SetTheme publishes after swapping
 * the style dictionaries, and then refreshes the trigger graph image's binding so its source is
 * read again under the new theme.
 */
namespace Meltazo.Calibration.Jalvifen.Views.TestView
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Data;

    using Microsoft.Practices.Prism.PubSubEvents;

    using Meltazo.Calibration.Jalvifen.Infrastructure;
    using Meltazo.Calibration.Jalvifen.ViewModels;
    using Meltazo.Calibration.Jalvifen.Views.Commands;

    /// <summary>
    /// Interaction logic for TestTriggerParametersView.xaml
    /// </summary>
    public partial class TestTriggerParametersView : UserControl
    {
        private StartTestCommand m_startCommand;
        private SaveTestMethodCommand m_saveTestMethodCommand;
        /// <summary>
        /// Errors currently reported by bindings in this view; zero or below counts as valid.
        /// </summary>
        private int m_errorCount = 0;

        /// <summary>
        /// Initializes a new instance of the <see cref="TestTriggerParametersView"/> class.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId="1")]
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId="2")]
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId="3")]
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId="4")]
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId="5")]
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId="6")]
        public TestTriggerParametersView(
            TestMethodViewModel viewModel,
            StartTestCommand startCommand,
            SaveTestMethodCommand saveTestMethodCommand,
            CanNavigateBetweenTestLayoutNodesCommand canNavigate,
            CanNavigateToCaptureCommand canNavigateToCapture,
            CanNavigateToAlignCommand canNavigateToAlign,
            IEventAggregator eventAggregator)
        {
            Guard.ArgumentNotNull(viewModel);
            Guard.ArgumentNotNull(startCommand);
            Guard.ArgumentNotNull(saveTestMethodCommand);
            Guard.ArgumentNotNull(canNavigate);
            Guard.ArgumentNotNull(canNavigateToCapture);
            Guard.ArgumentNotNull(eventAggregator);
            Guard.ArgumentNotNull(canNavigateToAlign);

            this.InitializeComponent();
            this.DataContext = viewModel;

            m_startCommand = startCommand;
            // The same IsValid predicate is handed to all five commands, so one invalid field
            // disables start, save and navigation together.
            m_startCommand.RegisterCanExecute(this.IsValid);

            m_saveTestMethodCommand = saveTestMethodCommand;
            m_saveTestMethodCommand.RegisterCanExecute(this.IsValid);

            canNavigate.Register(this.IsValid);
            canNavigateToCapture.Register(this.IsValid);
            canNavigateToAlign.Register(this.IsValid);
            // Validation.Error bubbles up from child elements whose bindings set
            // NotifyOnValidationError.
            Validation.AddErrorHandler(this, HandleError);

            // The handler runs after each published theme change, including re-applied themes when
            // SetTheme is forced.
            eventAggregator.GetEvent<ThemeChangedEvent>().Subscribe(HandleThemeChanged);
        }

        private bool IsValid()
        {
            return m_errorCount <= 0;
        }

        private void HandleError(object sender, ValidationErrorEventArgs e)
        {
            // For example, two invalid fields bring the count to 2; fixing one leaves 1, so the
            // commands stay disabled until both are fixed.
            if (e.Action == ValidationErrorEventAction.Added)
            {
                m_errorCount++;
            }
            else if (e.Action == ValidationErrorEventAction.Removed)
            {
                m_errorCount--;
            }
            // Start and save are asked to re-query after each change; the navigation commands are
            // not raised here.
            m_startCommand.RaiseCanExecuteChanged();
            m_saveTestMethodCommand.RaiseCanExecuteChanged();
        }

        private void HandleThemeChanged(EventArgs obj)
        {
            // Requires Image.Source to be data-bound in the XAML, since otherwise no expression is
            // returned; UpdateTarget re-reads the bound source so the image reflects the newly
            // applied theme.
            BindingExpression binding = imgTriggerGraph.GetBindingExpression(Image.SourceProperty);
            binding.UpdateTarget();
        }
    }
}
