/*
 * Imports tests from user-chosen files into the browser's current test repository on a background
 * thread, then reports a per-file summary. Execute shows a multi-select file dialog, checks that
 * the repository supports import/export and that its migrations match, and otherwise shows a
 * warning. The worker hands the file paths to ImportSetOfTests, counts each returned status and
 * stores a summary view model in a field. The completion handler raises ImportCommandExecuted with
 * that view model. A browser property change can replace the repository between runs.
 */
using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.QueryModule.ViewModels;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Windows;
using System.Windows.Input;

namespace Meltazo.Calibration.Valrevia.QueryModule.Commands
{
    /// <summary> Command to start the import from another database. </summary>
    public class ImportTestsFromDatabaseCommand : ICommand
    {
        #region fields
        private readonly IStringService m_stringService;
        /// <summary>
        /// Written by BgWorker_DoWork on the worker thread and read afterwards by
        /// BgWorker_RunWorkerCompleted, so it carries the result from one handler to the other.
        /// </summary>
        private FileOperationSummaryViewModel m_fileOperationVM;
        private IModalDialogService m_modalDialogService;
        private IOpenFileDialogService m_openFileDlgService;
        /// <summary>
        /// Replaced whenever the browser reports a TestRepository change, so imports target the
        /// repository the browser currently shows.
        /// </summary>
        private ITestRepository m_testRepo;
        private ITestsBrowser m_browser;
        #endregion

        #region Constructors

        /// <summary>Initialise a new instance of the <see cref="ImportTestsFromDatabaseCommand"/> class.</summary>
        public ImportTestsFromDatabaseCommand(
            ITestsBrowser browser,
            ITestRepository repo,
            IOpenFileDialogService openFileDlg, 
            IModalDialogService modalDialogService,
            IStringService stringService)
        {
            this.m_browser = browser;
            // Subscribing here keeps m_testRepo in step with the browser for the command's whole
            // lifetime.
            this.m_browser.PropertyChanged += this.Browser_PropertyChanged;
         
            this.m_openFileDlgService = openFileDlg;
            this.m_testRepo = repo;
            this.m_modalDialogService = modalDialogService;
            this.m_stringService = stringService;
        }

        #endregion

        #region ICommand Members

        /// <summary> Event to signal when the ability for a command to execute has changed. </summary>
        public event EventHandler CanExecuteChanged = delegate { };

        /// <summary> Event to signal that execution of the command has completed. </summary>
        public event EventHandler<FileOperationEventArgs> ImportCommandExecuted = delegate { };

        /// <summary> Event to signal that execution of the command has started. </summary>
        public event EventHandler ImportCommandStarted = delegate { };

        /// <summary>Determines if the command can execute on the target.</summary>
        /// <param name="parameter">The parameter or null.</param>
        /// <returns>true if the command can execute on the target; otherwise false.</returns>
        public bool CanExecute(object parameter)
        {
            // Are we allowed to execute - return true always
            return true;
        }

        /// <summary>Execute the command on the combo.</summary>
        /// <param name="parameter">the parameter or null.</param>
        public void Execute(object parameter)
        {
            this.m_openFileDlgService.Filter = "Carto Files |*.carto;";
            // Returns the chosen paths; a cancelled dialog gives null or an empty array, which is
            // checked further down.
            string[] filepath = this.m_openFileDlgService.ShowMultiSelectFileDialog(string.Empty, m_stringService.GetString("ImportTitle"));

            // The migration check runs even when the dialog was cancelled, so an incompatible
            // repository still shows the warning.
            var importRepo = m_testRepo as ISupportImportExport<Guid>;
            if (importRepo != null && importRepo.ComapareDBMigrations())
            {
                if (filepath != null && filepath.Length > 0)
                {
                    // start a background thread and perform the import
                    BackgroundWorker bgWorker = new BackgroundWorker();

                    bgWorker.DoWork += this.BgWorker_DoWork;
                    bgWorker.RunWorkerCompleted += this.BgWorker_RunWorkerCompleted;

                    // The path array travels as the worker argument and is read back from
                    // e.Argument in BgWorker_DoWork.
                    bgWorker.RunWorkerAsync(filepath);
                    // Raised after RunWorkerAsync returns, while the import may already be
                    // running.
                    this.ImportCommandStarted(this, null);
                }
            }
            else
            {
                this.m_modalDialogService.ShowMsg(
                    this.m_stringService.GetString("DBMigrations_Incompatible_ErrorMsg"),
                    this.m_stringService.GetString("UI_MB_WarningMessageBoxHeading"),
                    MessageBoxImage.Exclamation);
            }
        }

        #endregion

        #region private methods

        private void BgWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            // get the arguments from the backgroundworker
            var cartoFiles = e.Argument as string[];

            var resultCollection = new List<FileOpResultViewModel>();

            int successCounter = 0;
            int failedCounter = 0;
            int alreadyExistsCounter = 0;

            var results = new Dictionary<string, string>();
            try
            {
                // Execute only starts the worker after this same cast succeeded and the migrations
                // matched.
                results = (this.m_testRepo as ISupportImportExport<Guid>).ImportSetOfTests(cartoFiles);

                foreach (var key in results)
                {
                    resultCollection.Add(new FileOpResultViewModel { Name = key.Key, Status = key.Value });

                    // Statuses are compared in upper case, so "Success" also counts; any status
                    // other than SUCCESS or ALREADY_EXISTS counts as a failure.
                    if (key.Value.ToUpper() == "SUCCESS")
                    {
                        successCounter++;
                    }
                    else if (key.Value.ToUpper() == "ALREADY_EXISTS")
                    {
                        alreadyExistsCounter++;
                    }
                    else
                    {
                        failedCounter++;
                    }
                }

                string summary = string.Empty;

                // The parts are concatenated in a fixed order. For example, 3 successes and 1
                // existing test give the success message for 3 followed by the already-exists
                // message for 1.
                if (results.Count > 0)
                {
                    // only if new tests were loaded
                    if (successCounter > 0)
                    {
                        summary = string.Format(m_stringService.GetStringForCulture("DBLoadSuccessMsg", CultureInfo.CurrentCulture), successCounter);
                    }

                    if (alreadyExistsCounter > 0)
                    {
                        summary += string.Format(m_stringService.GetStringForCulture("DBTestAlreadyExists", CultureInfo.CurrentCulture), alreadyExistsCounter);
                    }

                    if (failedCounter > 0)
                    {
                        summary += string.Format(m_stringService.GetStringForCulture("DBLoadErrorMsg", CultureInfo.CurrentCulture), failedCounter);
                    }

                    // When no results come back, the field is not assigned and keeps whatever an
                    // earlier run left, or null.
                    this.m_fileOperationVM = new FileOperationSummaryViewModel(resultCollection, m_stringService.GetStringForCulture("LoadingSummery", CultureInfo.CurrentCulture), summary);
                }
            }
            catch (Exception ex)
            {
                string str = ex.Message;
                // Rethrowing lets the BackgroundWorker capture the exception and pass it to the
                // completion handler as e.Error.
                throw;
            }
        }

        private void BgWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // Listeners are notified before any error is raised, so they still receive the current
            // summary view model.
            this.ImportCommandExecuted(this, new FileOperationEventArgs(this.m_fileOperationVM));
            if (e.Error != null)
            {
                // An error from the worker is thrown again here, in the completion handler,
                // wrapped with only its message.
                throw new InvalidOperationException(e.Error.Message);                
            }
        }

        private void Browser_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Only the repository change matters here, because CanExecute does not depend on the
            // browser's state.
            if (e.PropertyName == "TestRepository")
            {
                var viewmodel = sender as TestBrowserViewModel;
                this.m_testRepo = viewmodel.TestRepository;
            }
        }
        #endregion
    }
}
