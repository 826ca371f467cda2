using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.QueryModule.ViewModels;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Windows.Input;

namespace Meltazo.Calibration.Valrevia.QueryModule.Commands
{
    /// <summary> Command to export the selected test to the file system.</summary>
    public class ExportTestsToFilesCommand : ICommand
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

        /// <summary>Initialise a new instance of  the <see cref="ExportTestsToFilesCommand"/> class.</summary>
        public ExportTestsToFilesCommand(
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
        public event EventHandler<FileOperationEventArgs> ExportCommandExecuted = delegate { };

        /// <summary> Event to signal that execution of the command has started. </summary>
        public event EventHandler ExportCommandStarted = delegate { };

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

            // The guard checks Tests while the loop reads SelectedTests, so a null Tests list
            // exports nothing even when tests are selected.
            if (this.m_browser.Tests != null)
            { 
                // A duplicate id among the selected tests would make Add throw here on the UI
                // thread, before any dialog is shown.
                foreach (TestHeader test in this.m_browser.SelectedTests)
                {
                    // Names shorter than 40 characters are used whole; longer ones are cut to 35
                    // characters plus "...", so a 50-character name becomes 38 characters before
                    // "_" and the id are added.
                    if (test.Name.Length < 40)
                    {
                        // The id suffix keeps labels distinct when two selected tests share a
                        // name, since labels become result names.
                        testIds.Add(test.Id, test.Name + "_" + test.Id);
                    }
                    else
                    {
                        testIds.Add(test.Id, test.Name.Substring(0, 35) + "..." + "_" + test.Id);
                    }
                }
            }

            // The filter has to be set before the dialog is shown, since it is read when the
            // dialog opens.
            this.m_saveFileDlgService.Filter = "RTL file | *.rtl";
            string exportPath = this.m_saveFileDlgService.ShowSaveInFolderDialog(string.Empty);
          
            // A cancelled or empty folder choice starts no worker and raises no started event.
            if (!string.IsNullOrEmpty(exportPath))
            {
                // start a background thread and perform the export
                BackgroundWorker bgWorker = new BackgroundWorker();

                bgWorker.DoWork += this.BgWorker_DoWork;
                bgWorker.RunWorkerCompleted += this.BgWorker_RunWorkerCompleted;

                var args = new ExportCommandArgs
                {
                    Path = exportPath,
                    TestIds = testIds
                };

                bgWorker.RunWorkerAsync(args);
                // Started is raised after RunWorkerAsync, so the worker may already be running
                // when listeners react.
                this.ExportCommandStarted(this, null);
            }
        }

        #endregion

        #region private methods

        private void BgWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            ExportCommandArgs args = e.Argument as ExportCommandArgs;
            var resultCollection = new List<FileOpResultViewModel>();

            if (args != null)
            {
                int successCounter = 0;
                int failedCounter = 0;

                // The repository is re-read from the browser on the worker thread, replacing the
                // one given to the constructor, so the export uses whatever repository the browser
                // holds at that moment.
                m_testRepo = this.m_browser.TestRepository;
                
                // Each test is exported alone inside its own try, so one failing test is recorded
                // as FAILED and the rest still run.
                foreach (var file in args.TestIds)
                {
                    try
                    {
                        var tests = new Dictionary<Guid, string>();
                        tests.Add(file.Key, file.Value);
                        this.m_testRepo.Export(tests, args.Path);
                        resultCollection.Add(new FileOpResultViewModel { Name = file.Value, Status = "SUCCESS" });
                        successCounter++;
                    }
                    catch (Exception)
                    {
                        resultCollection.Add(new FileOpResultViewModel { Name = file.Value, Status = "FAILED" });
                        failedCounter++;
                    }
                }

                string summary = string.Empty;

                // With no ids the summary stays empty, but the summary view model is still built
                // with an empty result list.
                if (args.TestIds.Count > 0)
                {
                    // only if tests were exported
                    if (successCounter > 0)
                    {
                        summary = string.Format(
                            m_stringService.GetStringForCulture(
                                "DBExportSucessMsg", 
                                CultureInfo.CurrentCulture), 
                            successCounter);
                    }

                    if (failedCounter > 0)
                    {
                        // Appended to any success text, so a mixed run shows both counts; for
                        // example 3 successes and 1 failure give both messages in one string.
                        summary += string.Format(
                            m_stringService.GetStringForCulture(
                                "DBExportError", 
                                CultureInfo.CurrentCulture), 
                            failedCounter);
                    }
                }

                // Written on the worker thread and read in the completed handler; a run with null
                // args leaves the view model from a previous run in place.
                this.m_fileOperationVM = new FileOperationSummaryViewModel(
                    resultCollection, m_stringService.GetStringForCulture(
                    "ExportSummary",
                    CultureInfo.CurrentCulture), 
                    summary);
            }
        }

        private void BgWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // Raised even when DoWork threw; e.Error is not checked, so listeners then get the
            // previous or a null view model.
            this.ExportCommandExecuted(this, new FileOperationEventArgs(this.m_fileOperationVM));
        }

        private void Browser_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Only these two property names re-query CanExecute; other changes to the selection do
            // not raise CanExecuteChanged.
            if (e.PropertyName == "SelectedTestId" || e.PropertyName == "PageNumber")
            {
                this.CanExecuteChanged(this, null);
            }
        }

        #endregion

        #region Nested Classes

        private class ExportCommandArgs
        {
            public string Path { get; set; }
            public Dictionary<Guid, string> TestIds  { get; set; }
        }

        #endregion
    }
}
