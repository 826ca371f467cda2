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
    /// <summary> Command to export the selected test to the database.</summary>
    public class ExportTestsToDatabaseCommand : ICommand
    {
        #region fields
        private readonly IStringService m_stringService;
        private ITestsBrowser m_browser;
        private FileOperationSummaryViewModel m_fileOperationVM;
        private IModalDialogService m_modalDialogService;
        private ISaveFileDialogService m_saveFileDlgService;
        private ITestRepository m_testRepo;
        #endregion

        #region Constructors

        /// <summary>Initialise a new instance of the <see cref="ExportTestsToDatabaseCommand"/> class.</summary>
        public ExportTestsToDatabaseCommand(
            ITestsBrowser browser,
            ITestRepository repo,
            ISaveFileDialogService saveFileDlgService,
            IModalDialogService modalDialogService,
            IStringService stringService)
        {
            this.m_browser = browser;
            this.m_browser.PropertyChanged += this.Browser_PropertyChanged;

            this.m_testRepo = repo;
            this.m_saveFileDlgService = saveFileDlgService;
            this.m_modalDialogService = modalDialogService;
            this.m_stringService = stringService;
        }

        #endregion

        #region ICommand Members

        /// <summary> Event to signal when the ability for a command to execute has changed. </summary>
        public event EventHandler CanExecuteChanged = delegate { };

        /// <summary> Event to signal that execution of the command has completed. </summary>
        public event EventHandler<FileOperationEventArgs> ExtractTestCommandExecuted = delegate { };

        /// <summary> Event to signal that execution of the command has started. </summary>
        public event EventHandler ExtractTestCommandStarted = delegate { };

        /// <summary>Determines if the command can execute on the target.</summary>
        /// <param name="parameter">The parameter or null.</param>
        /// <returns>true if the command can execute on the target; otherwise false.</returns>
        public bool CanExecute(object parameter)
        {
            // Are we allowed to execute - only when a test is selected?
            return this.m_browser.SelectedTests != null && this.m_browser.SelectedTests.Count > 0;
        }

        /// <summary>Execute the command on the combo.</summary>
        /// <param name="parameter">the parameter or null.</param>
        public void Execute(object parameter)
        {
            // create the list of Test ids with their names to be exported
            // this would be passed to the background worker for exporting
            var testIds = new Dictionary<Guid, string>();

            // Same naming rule as the file export: names of 40 characters or more are cut to 35
            // characters plus "...", then "_" and the id are added.
            if (this.m_browser.Tests != null)
            { 
                foreach (TestHeader test in this.m_browser.SelectedTests)
                {
                    if (test.Name.Length < 40)
                    {
                        testIds.Add(test.Id, test.Name + "_" + test.Id);
                    }
                    else
                    {
                        // Substring(0, 35) is reached only when the length is at least 40, so it
                        // cannot run past the end of the name.
                        testIds.Add(test.Id, test.Name.Substring(0, 35) + "..." + "_" + test.Id);
                    }
                }
            }

            // Export is offered only when the repository supports import and export and both
            // databases report matching migrations; otherwise a warning is shown and no folder
            // dialog appears.
            var tmpTestRepo = m_testRepo as ISupportImportExport<Guid>;            
            if (tmpTestRepo!=null && tmpTestRepo.ComapareDBMigrations())
            {
                // only if the migration for the source and destination repositories are same can we proceed to export
                // the migration can differ only when source db is of an older (or newer) version.
                string exportPath = this.m_saveFileDlgService.ShowSaveInFolderDialog(string.Empty);

                // An empty path from a cancelled dialog ends the command with no started event.
                if (!string.IsNullOrEmpty(exportPath))
                {
                    // start a background thread and perform the export
                    BackgroundWorker bgWorker = new BackgroundWorker();

                    bgWorker.DoWork += this.BgWorker_DoWork;
                    bgWorker.RunWorkerCompleted += this.BgWorker_RunWorkerCompleted;

                    var args = new ExportTestCommandArgs
                    {
                        Path = exportPath,
                        TestIds = testIds
                    };

                    bgWorker.RunWorkerAsync(args);
                    // Raised after the worker is queued, so the export may already be running.
                    this.ExtractTestCommandStarted(this, null);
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
            ExportTestCommandArgs args = e.Argument as ExportTestCommandArgs;
            var resultCollection = new List<FileOpResultViewModel>();

            if (args != null)
            {
                int successCounter = 0;
                int failedCounter = 0;

                // A repository without import and export support yields an empty result map, so no
                // rows and an empty summary.
                var testRepo = this.m_testRepo as ISupportImportExport<Guid>;

                var fileNames = new Dictionary<string, string>();
                if (testRepo != null)
                {
                    // All tests go to the repository in one call, which returns a status per name;
                    // an exception here ends DoWork without building the view model.
                    fileNames = testRepo.ExportSetOfTests(
                        args.TestIds,
                        args.Path);
                }

                foreach (var key in fileNames)
                {
                    resultCollection.Add(new FileOpResultViewModel { Name = key.Key, Status = key.Value });

                    // Comparison is case-insensitive through ToUpper; any status other than
                    // SUCCESS counts as a failure.
                    if (key.Value.ToUpper() == "SUCCESS")
                    {
                        successCounter++;
                    }
                    else
                    {
                        failedCounter++;
                    }
                }

                string summary = string.Empty;

                // The guard uses the requested ids rather than the returned map, so an empty map
                // from a request with ids gives an empty summary.
                if (args.TestIds.Count > 0)
                {
                    // only if tests were exported
                    if (successCounter > 0)
                    {
                        summary = string.Format(
                            this.m_stringService.GetStringForCulture(
                                "DBExportSucessMsg",
                                CultureInfo.CurrentCulture),
                            successCounter);
                    }

                    if (failedCounter > 0)
                    {
                        summary += string.Format(
                            this.m_stringService.GetStringForCulture(
                                "DBExportError",
                                CultureInfo.CurrentCulture),
                            failedCounter);
                    }
                }

                this.m_fileOperationVM = new FileOperationSummaryViewModel(resultCollection, this.m_stringService.GetStringForCulture("ExportSummary", CultureInfo.CurrentCulture), summary);
            }
        }

        private void BgWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // A failed run passes on an empty summary carrying the error message.
            if (e.Error != null)
            {
                this.m_fileOperationVM = new FileOperationSummaryViewModel(new List<FileOpResultViewModel>(), this.m_stringService.GetStringForCulture("ExportSummary", CultureInfo.CurrentCulture), e.Error.Message);
            }

            this.ExtractTestCommandExecuted(this, new FileOperationEventArgs(this.m_fileOperationVM));
        }

        private void Browser_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "SelectedTestId" || e.PropertyName == "PageNumber")
            {
                this.CanExecuteChanged(this, null);
            }

            // Keeps the repository in step with the browser; the cast assumes the sender is a
            // TestBrowserViewModel and throws NullReferenceException otherwise.
            if (e.PropertyName == "TestRepository")
            {
                var viewmodel = sender as TestBrowserViewModel;
                this.m_testRepo = viewmodel.TestRepository;
            }
        }

        #endregion

        #region Nested Classes

        private class ExportTestCommandArgs
        {
            public string Path { get; set; }
            public Dictionary<Guid, string> TestIds { get; set; }
        }

        #endregion
    }
}
