namespace Meltazo.Calibration.Valrevia.QueryModule.ViewModels
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Globalization;
    using System.Linq;
    using System.Windows;
    using System.Windows.Input;
    using Infrastructure.DataAccess;
    using Infrastructure.Interfaces;
    using Infrastructure.Services;
    using Microsoft.Practices.Prism.Commands;
    using Microsoft.Practices.Unity;
    using Model.Interface;

    /// <summary>
    /// A simple viewmodel for a test browser that restores deleted tests.
    /// </summary>
    public class RestoreTestsViewModel : TestBrowserViewModel
    {
        /// <summary>
        /// A service of informing the user.
        /// </summary>
        private readonly IModalDialogService m_modalDialogService;

        private readonly DelegateCommand m_restoreCommand;

        /// <summary>
        /// A service for localising text.
        /// </summary>
        private readonly IStringService m_stringService;

        /// <summary>
        /// A service for interacting with the busy window.
        /// </summary>
        private readonly IBusyWindowIndicator m_busyWindowIndicator;

        /// <summary>
        /// Initializes a new instance of the RestoreTestsViewModel class.
        /// </summary>
        /// <param name="container">The IOC container.</param>
        /// <param name="pluginArgumentsInstance">the plugin arguments instance</param>
        /// <param name="channelBrowser">a value indicating whether the browser shows channels</param>
        public RestoreTestsViewModel(IUnityContainer container, IPluginArguments pluginArgumentsInstance, bool channelBrowser = false) : 
            base(container, pluginArgumentsInstance, "restore", channelBrowser)
        {
            m_modalDialogService = container.Resolve<IModalDialogService>();

            // CanRestore controls whether restore is enabled, so any change to the selection or
            // the list must be followed by RaiseCanExecuteChanged.
            m_restoreCommand = new DelegateCommand(HandleRestore, CanRestore);            
            m_stringService = container.Resolve<IStringService>();
            m_busyWindowIndicator = container.Resolve<IBusyWindowIndicator>();
        }

        /// <summary>
        /// Gets the restore command.
        /// </summary>
        public ICommand RestoreCommand
        {
            get
            {
                return m_restoreCommand;
            }           
        }

        /// <summary>
        /// For full tests the check matches the header overload: only tests with either
        /// deleted tag pass this check.
        /// </summary>
        protected override bool ValidateTestCritera(ITest test)
        {
            return test.TestDoc.SystemTags.Contains("deleted") || test.TestDoc.SystemTags.Contains("[SYS]deleted");
        }

        protected override bool ValidateTestCritera(TestHeader test)
        {
            // A header passes when either the plain or the system-prefixed deleted tag is present.
            return test.SystemTags.Contains("deleted") || test.SystemTags.Contains("[SYS]deleted");
        }


        protected override void TestsCollectionCurrentChanged(object sender, EventArgs e)
        {
            base.TestsCollectionCurrentChanged(sender, e);
            // The current item has moved, so the restore button has to re-check CanRestore.
            m_restoreCommand.RaiseCanExecuteChanged();
        }

        protected override void PopulateTestList(IEnumerable<TestHeader> testDocuments)
        {
            // Only the plain deleted tag is matched here, so a header carrying just the prefixed
            // tag is left out of the list.
            var deletedTests = testDocuments.Where(t => t.SystemTags.Contains("deleted"));
            base.PopulateTestList(deletedTests);
        }

        protected override void HandleSelectionChanged()
        {
            // The can-execute refresh runs before each base handler in these overrides, so the
            // button is re-checked on every paging or search step.
            m_restoreCommand.RaiseCanExecuteChanged();
            base.HandleSelectionChanged();
        }

        protected override void NextCommandHandler()
        {
            m_restoreCommand.RaiseCanExecuteChanged();
            base.NextCommandHandler();
        }

        protected override void LastCommandHandler()
        {
            m_restoreCommand.RaiseCanExecuteChanged();
            base.LastCommandHandler();
        }

        protected override void PreviousCommandHandler()
        {
            m_restoreCommand.RaiseCanExecuteChanged();
            base.PreviousCommandHandler();
        }

        protected override void FirstCommandHandler()
        {
            m_restoreCommand.RaiseCanExecuteChanged();
            base.FirstCommandHandler();
        }

        protected override void SearchTestsHandlerOnEnterCommand()
        {
            m_restoreCommand.RaiseCanExecuteChanged();
            base.SearchTestsHandlerOnEnterCommand();
        }

        /// <summary>
        /// Determines if the restore command can be called
        /// </summary>
        /// <returns>Boolean determining if the command can execute</returns>
        private bool CanRestore()
        {
            return Tests != null && SelectedTests.Count > 0;
        }

        /// <summary>
        /// The handler for the restore command.
        /// </summary>
        private void HandleRestore()
        {
            // A repository that does not support deletion cannot restore, so the command quietly
            // does nothing.
            if (!(TestRepository is ISupportDeletion<Guid>))
            {
                return;
            }

            if (SelectedTests == null || SelectedTests.Count == 0)
            {
                return;
            }

            var confirmationMessage = m_stringService.GetString("RestoreConfirmationSingle");

            // With two or more tests the count is placed into the format string, so three selected
            // tests give a message containing 3.
            if (SelectedTests.Count > 1)
            {
                confirmationMessage = string.Format(m_stringService.GetString("RestoreConfirmationMultiple"), SelectedTests.Count);
            }

            var result = m_modalDialogService.ShowMessage(confirmationMessage, m_stringService.GetString("ConfirmRestore"));
            // Both OK and Yes are taken as consent, whichever buttons the dialog service shows.
            if (result == MessageBoxResult.OK || result == MessageBoxResult.Yes)
            {
                var bgWorker = new BackgroundWorker();
                bgWorker.DoWork += BgWorker_DoWork;                
                bgWorker.RunWorkerCompleted += BgWorker_RunWorkerCompleted;
                bgWorker.RunWorkerAsync();
            }
        }

        /// <summary>
        /// Runs when bgworker finishes
        /// </summary>
        /// <param name="sender">The event sender object</param>
        /// <param name="e">The event arguments</param>
        private void BgWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            try
            {
                // The list is reloaded the same way it was produced, either by a refresh or by
                // repeating the search, so restored tests drop out of it.
                if (!SearchedState)
                {
                    RefreshCommandHandler();
                }
                else
                {
                    SearchHandler();
                }
            }
            finally
            {
                // Closing the busy window and clearing IsLoading happen even if the reload throws,
                // so the UI is never left looking busy.
                m_busyWindowIndicator.Close();
                IsLoading = false;
            }
        }

        /// <summary>
        /// Runs when bgworker starts.
        /// </summary>
        /// <param name="sender">The event sender object</param>
        /// <param name="e">The event arguments</param>
        private void BgWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            // This runs on the worker thread, so the busy indicator and IsLoading are touched off
            // the UI thread.
            m_busyWindowIndicator.ShowBusy(m_stringService.GetStringForCulture("LoadingTests", CultureInfo.CurrentCulture));
            IsLoading = true;
            var repository = TestRepository as ISupportDeletion<Guid>;
            // SelectedTests is read from the worker thread while the restores run, so the
            // selection must not change during this loop.
            foreach (TestHeader header in SelectedTests)
            {
                // If a restore throws, the rest of the selection is skipped and the completed
                // handler still runs.
                repository.Restore(header.Id);
            }
        }
    }
}
