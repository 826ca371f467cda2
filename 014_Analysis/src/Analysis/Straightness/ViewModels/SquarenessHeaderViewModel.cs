namespace Analysis.Straightness.ViewModels
{
    using System;
    using System.Diagnostics.CodeAnalysis;

    using Microsoft.Practices.Prism.Commands;
    using Microsoft.Practices.Prism.PubSubEvents;
    using Microsoft.Practices.Unity;

    using Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels;

    /// <summary>
    /// Defines the <see cref="SquarenessHeaderViewModel" /> class.
    /// </summary>
    public class SquarenessHeaderViewModel : PluginHeaderViewModel
    {
        /// <summary>
        /// The l page view: print requested event handler
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1009:DeclareEventHandlersCorrectly")]
        public event EventHandler<PrintCommandType> PrintRequested;

        /// <summary>
        /// The is printable flag
        /// </summary>
        private bool m_isPrintable;

        /// <summary>
        /// Initializes a new instance of the <see cref="SquarenessHeaderViewModel" /> class.
        /// </summary>
        /// <param name="container">The container.</param>
        /// <param name="eventAggregator">The event aggregator.</param>
        public SquarenessHeaderViewModel(IUnityContainer container, IEventAggregator eventAggregator)
            : base(container, eventAggregator)
        {
            // Both commands share one can-execute check, so they are enabled and disabled together
            // by IsPrintable.
            PrintCommand = new DelegateCommand(HandlePrint, CanPrint);
            ViewPdfCommand = new DelegateCommand(HandleViewPdf, CanPrint);
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is printable.
        /// </summary>
        /// <value><c>true</c> if this instance is printable; otherwise, <c>false</c>.</value>
        public bool IsPrintable
        {
            get
            {
                return m_isPrintable;
            }
            set
            {
                m_isPrintable = value;
                // DelegateCommand does not re-query CanPrint by itself; without these calls the
                // buttons keep their old enabled state.
                PrintCommand.RaiseCanExecuteChanged();
                ViewPdfCommand.RaiseCanExecuteChanged();
            }
        }

        /// <summary>
        /// Gets the print command.
        /// </summary>
        /// <value>The print command.</value>
        public DelegateCommand PrintCommand { get; private set; }

        /// <summary>
        /// Gets the view PDF command.
        /// </summary>
        /// <value>The view PDF command.</value>
        public DelegateCommand ViewPdfCommand { get; private set; }

        /// <summary>
        /// Called when print is requested.
        /// </summary>
        /// <param name="e">The e.</param>
        protected virtual void OnPrintRequested(PrintCommandType e)
        {
            // The handler is copied to a local first, so an unsubscribe between the null check and
            // the call cannot cause a null invocation.
            EventHandler<PrintCommandType> handler = PrintRequested;
            if (handler != null)
            {
                handler(this, e);
            }
        }

        /// <summary>
        /// Determines whether this instance can print.
        /// </summary>
        /// <returns><c>true</c> if this instance can print; otherwise, <c>false</c>.</returns>
        private bool CanPrint()
        {
            // This is false until the controller sets IsPrintable after both analysis inputs
            // become available.
            return IsPrintable;
        }

        /// <summary>
        /// Handles the print.
        /// </summary>
        private void HandlePrint()
        {
            // The event field is read twice here with no local copy, unlike OnPrintRequested.
            if (PrintRequested != null)
            {
                PrintRequested(this, PrintCommandType.Print);
            }
        }

        /// <summary>
        /// Handles the view PDF.
        /// </summary>
        private void HandleViewPdf()
        {
            if (PrintRequested != null)
            {
                PrintRequested(this, PrintCommandType.ViewPdf);
            }
        }
    }
}
