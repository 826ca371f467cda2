namespace Meltazo.Calibration.Valrevia.QueryModule.ViewModels
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using System.Windows.Data;
    using System.Windows.Input;
    using Microsoft.Practices.Prism.Commands;
    using Microsoft.Practices.Prism.Mvvm;

    /// <summary>
    /// A simple viewmodel for showing file operation reports.
    /// </summary>
    [ExcludeFromCodeCoverage]
    public class FileOperationSummaryViewModel : BindableBase
    {
        /// <summary>
        /// A value indicating the request to close the view.
        /// </summary>
        private bool m_requestViewClose;

        /// <summary>
        /// Initializes a new instance of the <see cref="FileOperationSummaryViewModel" /> class.
        /// </summary>
        public FileOperationSummaryViewModel(List<FileOpResultViewModel> results, string title, string status)
        {
            // The results are copied to an array, so later changes to the passed list do not show
            // in the view; a null list throws here.
            this.Results = new ListCollectionView(results.ToArray());
            this.Title = title;
            this.StatusMsg = status;
            // The view watches this flag, so it must begin false or the view would close as soon
            // as it opened.
            this.RequestViewClose = false;
            this.FinishCommand = new DelegateCommand(this.FinishCommandHandler);
        }

        /// <summary>
        /// Event raised when the view should be closed
        /// </summary>
        public event EventHandler CloseViewCommand = (c, e) => { };

        /// <summary>
        /// Gets or sets finish command.
        /// </summary>
        public ICommand FinishCommand { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [request view close].
        /// </summary>
        public bool RequestViewClose
        {
            get
            {
                return this.m_requestViewClose;
            }

            set
            {
                this.m_requestViewClose = value;
                this.OnPropertyChanged(() => this.RequestViewClose);
            }
        }

        /// <summary>
        /// Gets or sets the operation results collection.
        /// </summary>
        public System.ComponentModel.ICollectionView Results { get; set; }

        /// <summary>
        /// Gets or sets the status message.
        /// </summary>
        public string StatusMsg { get; set; }

        /// <summary>
        /// Gets or sets the title.
        /// </summary>
        public string Title { get; set; }

        /// <summary>
        /// The finish command handler
        /// </summary>
        private void FinishCommandHandler()
        {
            // The flag is set before the event is raised so that both a view bound to the property
            // and an event subscriber see the close request.
            this.RequestViewClose = true;
            // The event args are null rather than EventArgs.Empty, so handlers must not
            // dereference them.
            this.CloseViewCommand(this, null);
        }
    }
}
