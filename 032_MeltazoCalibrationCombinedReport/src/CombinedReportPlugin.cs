namespace Meltazo.Calibration.CombinedReport
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Windows.Controls;
    using Microsoft.Practices.Unity;
    using Meltazo.Calibration.CombinedReport.Services;
    using Meltazo.Calibration.CombinedReport.ViewModel;
    using Meltazo.Calibration.CombinedReport.Views;
    using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;
    using Meltazo.Calibration.Valrevia.Infrastructure.EventHandlers;
    using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
    using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
    using Meltazo.Calibration.Valrevia.Infrastructure.Services;
    using Meltazo.Calibration.Valrevia.Model.Interface;
    using Meltazo.Calibration.Valrevia.Model.Test;
    using System.IO;
    using System.Text.RegularExpressions;

    /// <summary>
    /// Provides a plugin that will print all selected Analysis Modules.
    /// </summary>
    public class CombinedReportPlugin : IApplicationCommand
    {
        /// <summary>
        /// Stores a local instance of IModalDialogService
        /// </summary>
        private readonly IModalDialogService m_modalDialogService;

        /// <summary>
        /// Stores a local instance of IStringService
        /// </summary>
        private readonly IStringService m_stringService;

        /// <summary>
        /// Stores a local instance of ITestRepositoryProvider
        /// </summary>
        private readonly ITestRepositoryProvider m_testRepositoryProvider;

        /// <summary>
        /// Prinatble analysis modules List for Combine Analysis PopUp
        /// </summary>
        private IEnumerable<IAnalysisPrintModule> m_analysisPrintModules;

        /// <summary>
        /// View model of the Combine Analysis PopUp
        /// </summary>
        private CombineAnalysisReportsViewModel m_combineAnalysisViewModel;

        /// <summary>
        /// Time of the Printing
        /// </summary>
        private DateTime m_printTime;

        /// <summary>
        /// Selected Test
        /// </summary>
        private ITest m_testDocument;

        /// <summary>
        /// Busy Indicator
        /// </summary>
        private IBusyWindowIndicator m_busyWindowIndicator;

        /// <summary>
        /// Initializes a new instance of the <see cref="CombinedReportPlugin" /> class.
        /// </summary>
        /// <param name="container">The container.</param>
        public CombinedReportPlugin(IUnityContainer container)
        {
            Microsoft.Practices.Unity.Utility.Guard.ArgumentNotNull(container, "container");

            // Initialize the file if it is not created.
            List<PrintableModulesGroup> modulesGroup = new List<PrintableModulesGroup>();
            // The sort-order file is created empty on first run so that later loads find a file to
            // read; an existing file is never overwritten here.
            if (!File.Exists(XmlSortModuleGroupInfoSerializationService.GetFilePath(false)))
            {
                XmlSortModuleGroupInfoSerializationService objXmlSortModuleGroupInfoSerializationService = new XmlSortModuleGroupInfoSerializationService();
                objXmlSortModuleGroupInfoSerializationService.Save(false, modulesGroup);
            }

            this.m_stringService = container.Resolve<IStringService>();
            this.m_busyWindowIndicator = container.Resolve<IBusyWindowIndicator>();
            this.m_testRepositoryProvider = container.Resolve<ITestRepositoryProvider>();
            // ResolveAll returns only named registrations, so the unnamed default registration of
            // IAnalysisModule is not part of this list.
            IEnumerable<IAnalysisModule> allModules = container.ResolveAll<IAnalysisModule>();

            List<IAnalysisPrintModule> allPrintableModule = new List<IAnalysisPrintModule>();

            foreach (IAnalysisModule analysisModule in allModules)
            {
                // Only modules that also implement IAnalysisPrintModule can write pages, so the
                // others are skipped.
                if (analysisModule is IAnalysisPrintModule)
                {
                    allPrintableModule.Add(analysisModule as IAnalysisPrintModule);
                }
            }

            // The test explorer module is appended last on purpose: Print later reaches it through
            // Last(), so nothing may be added to this list after it.
            var testEexplorer = container.Resolve<IAnalysisPrintModule>("TestExplorerModule");
            allPrintableModule.Add(testEexplorer);
            this.m_modalDialogService = container.Resolve<IModalDialogService>();

            this.AnalysisPrintModules = allPrintableModule ?? allPrintableModule.ToList();

            // Name of combine Report
            this.Name = this.m_stringService.GetString("CombinedReport");

            // Description of combine Report
            this.Description = this.m_stringService.GetString("CombinedReportPrinting");

            // Id of combine Report
            this.Id = new Guid("{7A9E5EF8-E6DE-45EF-A54F-D4BED444E8EF}");

            // Icon of AnalysisPrinting
            this.Icon = "Print";
        }

        /// <summary>
        /// Gets or sets printable modules on MainTab
        /// </summary>
        public IEnumerable<IAnalysisPrintModule> AnalysisPrintModules
        {
            get
            {
                return this.m_analysisPrintModules;
            }

            set
            {
                this.m_analysisPrintModules = value;
            }
        }

        /// <summary>
        /// Gets or sets Combine Analysis View Model
        /// </summary>
        public CombineAnalysisReportsViewModel CombineAnalysisViewModel
        {
            get
            {
                return this.m_combineAnalysisViewModel;
            }

            set
            {
                this.m_combineAnalysisViewModel = value;
            }
        }

        /// <summary>
        /// Gets a value indicating the description of the command in either plain text or localizable {Key}.
        /// </summary>
        public string Description { get; private set; }

        /// <summary>
        /// Gets icon of the command
        /// </summary>
        public string Icon { get; private set; }

        /// <summary>
        /// Gets a unique identifier for the command.
        /// </summary>
        public Guid Id { get; private set; }

        /// <summary>
        /// Gets a value indicating the name of the command in either plain text or localizable {Key}.
        /// </summary>
        public string Name { get; private set; }

        /// <summary>
        /// Gets or sets print Time to use it in cretaed Pdf Names
        /// </summary>
        public DateTime PrintTime
        {
            get
            {
                return this.m_printTime;
            }

            set
            {
                this.m_printTime = value;
            }
        }

        /// <summary>
        /// It is used to invoke the CombineAnalysisReports
        /// </summary>
        /// <param name="args">The arguments are accessed</param>
        public void Invoke(IPluginArguments args)
        {
            if (args.Data != null)
            {
                // Get the Selected Test.
                Guid testGuid = new Guid(args.Data.ToString());
                var testRepository = m_testRepositoryProvider.Current;
                // Blocking on Result runs the lookup synchronously on the calling thread; a
                // faulted task surfaces here as an AggregateException.
                m_testDocument = testRepository.GetTestAsync(testGuid).Result;

                if (this.m_testDocument == null)
                {
                    throw new ArgumentException(this.m_stringService.GetString("CombineReport_Exception_SelectTest"));
                }

                // Show Combine Analysis Popup  
                this.m_combineAnalysisViewModel = new CombineAnalysisReportsViewModel(this.m_analysisPrintModules.ToList<IAnalysisPrintModule>(), this.m_testDocument, this.m_stringService, this.m_busyWindowIndicator);          
                // The handler is attached to a new view model on every Invoke, so printing always
                // acts on the test and view model of the latest invocation.
                this.m_combineAnalysisViewModel.PrintEvent += this.CombineAnalysisViewModel_PrintEvent;
                CombineAnalysisReport combineReport = new CombineAnalysisReport() { DataContext = this.m_combineAnalysisViewModel };
                this.m_modalDialogService.ShowDialog(combineReport, true, null);
            }
        }

        /// <summary>
        /// Loads this instance.
        /// </summary>
        public void Load()
        {
        }

        /// <summary>
        /// Prints all the selected analysis modules
        /// </summary>
        /// <param name="test">Test to Print</param>
        /// <param name="channel">In which channel </param>
        /// <param name="errorUnit">In which unit</param>
        public void Print(AnalysisTestDocument test, string channel, string errorUnit)
        {
            if (test == null)
            {
                throw new ArgumentException(this.m_stringService.GetString("CombineReport_Exception_SelectTest"));
            }

            int testExplorerModulePosition = 0;
            bool isTestExplorerModuleexist = false;
            Dictionary<string, int> validChildren;

            // A copy is taken so that the user reordering modules in the dialog during printing
            // cannot change the loop.
            List<AnalysisModuleData> printableModules = new List<AnalysisModuleData>(this.m_combineAnalysisViewModel.ModuleGroupForCurrentChannel.Modules);
            // Every output folder of one print run shares this time stamp; the "hh-mm-ss" format
            // is 12-hour, so two runs at 09:15:00 and 21:15:00 write to the same folder.
            this.m_printTime = DateTime.Now;
            string printFolder = Path.Combine(Path.GetTempPath(), this.m_printTime.ToString("hh-mm-ss"));
            if (Directory.Exists(printFolder))
            {
                Directory.Delete(printFolder, true);
            }
            for (int i = 0; i < printableModules.Count; i++)
            {
                // The test explorer is matched by display name rather than ShortName, and is
                // printed after the loop at its remembered index so its pages still sort into that
                // place.
                if (printableModules[i].ModuleName == "Test Explorer")
                {
                    testExplorerModulePosition = i;
                    isTestExplorerModuleexist = true;
                }
                else
                {
                    // Every registered module is compared by ShortName, so two modules sharing one
                    // ShortName would both print into folder i.
                    foreach (IAnalysisPrintModule analysisPrintModule in this.m_analysisPrintModules)
                    {
                        IAnalysisModule analysisModule = analysisPrintModule as IAnalysisModule;
                        if (analysisModule != null)
                        {
                            if (analysisModule.ShortName == printableModules[i].ModuleName.ToString())
                            {
                                IAnalysisPrintModule module = analysisPrintModule;
                                validChildren = this.FindValidSubAnalysisModules(printableModules[i]);
                                if (module == null)
                                {
                                    throw new ArgumentException(this.m_stringService.GetString("CombineReport_Exception_AnalysisNotFound"));
                                }

                                if (!test.TestDoc.Channels.ContainsKey(channel))
                                {
                                    throw new ArgumentException(this.m_stringService.GetString("CombineReport_Exception_ChannelInfoNotFound"));
                                }

                                // Each module writes into a subfolder named by its list index, for
                                // example %TEMP%\09-15-00\2, which later fixes its place in the
                                // combined report.
                                module.Print(test, channel, Convert.ToString(Path.Combine(Path.GetTempPath(), this.m_printTime.ToString("hh-mm-ss"), Convert.ToString(i))), validChildren);
                            }
                        }
                    }
                }
            }

            if (isTestExplorerModuleexist)
            {
                validChildren = this.FindValidSubAnalysisModules(printableModules[testExplorerModulePosition]);
                // This relies on the constructor having added the test explorer module as the
                // final element of the printable list.
                this.m_analysisPrintModules.Last().Print(test, channel, Convert.ToString(Path.Combine(Path.GetTempPath(), this.m_printTime.ToString("hh-mm-ss"), testExplorerModulePosition.ToString())), validChildren);
            }

            string dirPath = Path.Combine(Path.GetTempPath(), this.m_printTime.ToString("hh-mm-ss"));
            List<string> validHTMLFiles = this.GetValidHtmlFilesPathForAllAnalysis(dirPath);
            // The folder name doubles as the report name passed to the viewer.
            PdfPrintService.CreateViewer().ViewCombinePdf(validHTMLFiles, this.m_printTime.ToString("hh-mm-ss"));
        }

        /// <summary>
        /// Unloads this instance.
        /// </summary>
        public void Unload()
        {
        }

        private void CombineAnalysisViewModel_PrintEvent(object sender, ChannelNameEventArgs e)
        {
            if (e.ChannelName != null)
            {
                // Print all the selected Analysis
                this.Print(this.m_testDocument as AnalysisTestDocument, e.ChannelName.ToString(), "micrometres");
            }
        }

        /// <summary>
        /// Finds the sub analysis modules selected for printing
        /// </summary>
        /// <param name="moduleData">Stored module data</param>
        /// <returns>Sub analysis module listed name and relevant position</returns>
        private Dictionary<string, int> FindValidSubAnalysisModules(AnalysisModuleData moduleData)
        {
            Dictionary<string, int> validChildren = new Dictionary<string, int>();
            int count = 0;
            foreach (ChildrenData children in moduleData.Children)
            {
                if (children.IsSelected)
                {
                    // The value is the rank among selected children only: selecting children A, C
                    // of A, B, C gives A=0, C=1. A repeated child name throws on Add.
                    validChildren.Add(children.Name, count);
                    count++;
                }
            }

            return validChildren;
        }

        /// <summary>
        /// Get Valid Html File Path For All Analysis
        /// </summary>
        /// <param name="dirPath">folder path contains the folders representing seleted analysis</param>
        /// <returns>return all htm file path stored in list</returns>
        private List<string> GetValidHtmlFilesPathForAllAnalysis(string dirPath)
        {
            List<string> allValidHTMLFiles = new List<string>();
            if (Directory.Exists(dirPath))
            {
                var dirinfo = Directory.GetDirectories(dirPath);
                List<int> allDirPosition = new List<int>();
                for (int i = 0; i < dirinfo.Length; i++)
                {
                    // The last run of digits in the folder path is taken as the module index, so a
                    // folder without digits yields an empty match and Convert throws a
                    // FormatException.
                    allDirPosition.Add(Convert.ToInt32(Regex.Match(dirinfo[i], @"(\d+)(?!.*\d)").Value));
                }

                // Sorting numerically keeps folder 10 after folder 2, which a string sort of the
                // names would not.
                allDirPosition.Sort();
                foreach (int position in allDirPosition)
                {
                    // Folders are rebuilt from the parsed number, so a folder named "02" would be
                    // looked up as "2".
                    allValidHTMLFiles.AddRange(this.GetValidHtmlFilesPathForSingleAnalysis(Path.Combine(dirPath, Convert.ToString(position))));
                }
            }
            else
            {
                // A missing folder means no module produced output for this run.
                throw new ArgumentException(this.m_stringService.GetString("CombineReport_Exception_ErrorInCombineReportGeneration"));
            }

            return allValidHTMLFiles;
        }

        /// <summary>
        /// Single analysis valid html path lsit
        /// </summary>
        /// <param name="dirPath">folder contains wise subAnalyis information</param>
        /// <returns>All the file path list</returns>
        private List<string> GetValidHtmlFilesPathForSingleAnalysis(string dirPath)
        {
            List<string> allValidHTMLFiles = new List<string>();
          
                // The search covers all subfolders, so pages from nested sub-analysis folders are
                // included.
                string[] htmlFilesFromDirectory = Directory.GetFiles(dirPath, "*.html", SearchOption.AllDirectories).ToArray();
                foreach (string file in htmlFilesFromDirectory)
                {
                    // Header and footer pages are excluded by a substring match on the full path,
                    // so any file whose path contains these names is dropped as well.
                    if (!file.Contains("Header.html") && !file.Contains("Footer.html"))
                    {
                        allValidHTMLFiles.Add(file);
                    }
                }

                // Pages within one module are ordered by ordinal-insensitive string comparison of
                // the full path, so page10 sorts before page2.
                allValidHTMLFiles.Sort();
            
            return allValidHTMLFiles;
        }
    }
}
