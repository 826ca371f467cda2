/*
 * Drives view models and services of the analysis application against a sample test kept in a
 * per-test temporary folder. Each test builds its objects directly, acts on them as the UI would
 * (selecting nodes, editing notes, executing commands) and checks the outcome through raised
 * events or the files written. The constructor creates the folder and passes it to ApiHost.Create
 * before any test body runs. Dispose deletes that folder, but PDFs written under the system temp
 * path are left in place.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using CompareModule.Services;
using Meltazo.Calibration.CombinedReport.Services;
using Meltazo.Calibration.CombinedReport.ViewModel;
using Meltazo.Calibration.UnitService.Interface;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Persistence;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.Valrevia.TestExplorer.Services;
using Meltazo.Calibration.Valrevia.TestExplorer.ViewModels;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Unity;
using Xunit;

namespace AnalysisApp.Tests
{
    /// <summary>
    /// Job 4, the parts that load under Mono (the other view models hold WPF collection views, and are
    /// followed through the code only): test explorer navigation, a compare-view operation and the
    /// combined report's module order.
    /// </summary>
    public class ViewModelTests : IDisposable
    {
        /// <summary>
        /// Set per instance. xUnit creates a new class instance for every test, so each test gets
        /// its own empty folder.
        /// </summary>
        private readonly string m_dir = Path.Combine(Path.GetTempPath(), "AnalysisApp.Tests", Guid.NewGuid().ToString("N"));

        public ViewModelTests()
        {
            Directory.CreateDirectory(m_dir);
            // Runs only after the folder exists, because it is handed that folder. The tests then
            // take their sample through ApiHost.Sample(m_dir).
            ApiHost.Create(m_dir);
        }

        public void Dispose()
        {
            // The recursive delete removes everything written under m_dir, including the
            // conditions.html output below.
            Directory.Delete(m_dir, true);
        }

        [Fact]
        public void TestExplorerListsTheChannelsAndReportsTheSelectedOne()
        {
            var test = ApiHost.Sample(m_dir).TestDoc;
            var explorer = new TestExplorerViewModel(test, new EventAggregator(), new LocalisedResourceService());
            var selected = new List<string>();
            // Collects every PropertyChanged name in the order it is raised. The later assertion
            // expects exactly the two selected keys, so any other property notification during
            // selection fails the test.
            explorer.PropertyChanged += (s, e) => selected.Add(e.PropertyName);

            // Only the first two top-level keys are pinned; more nodes may follow them.
            Assert.Equal(new[] { "Measurements", "Information" }, explorer.FirstGeneration.Select(n => n.DataKey).Take(2));
            // Each selection is expected to raise one notification named after the key just
            // selected.
            explorer.SelectNode("ATA");
            explorer.SelectNode("Information");
            Assert.Equal(new[] { "ATA", "Information" }, selected);
        }

        [Fact]
        public void TestInformationNotesAreSavedToTheTestFile()
        {
            var test = ApiHost.Sample(m_dir);
            var info = new TestInformationViewModel(test, ApiHost.Container);
            // SaveCommand is cast to ICommand to reach CanExecute. Saving is disabled before any
            // edit, enabled once the notes change, and disabled again after it executes.
            Assert.False(((System.Windows.Input.ICommand)info.SaveCommand).CanExecute(null));

            info.TestNotesValue = "Checked after repair";
            Assert.True(((System.Windows.Input.ICommand)info.SaveCommand).CanExecute(null));
            info.SaveCommand.Execute();

            Assert.False(((System.Windows.Input.ICommand)info.SaveCommand).CanExecute(null));
            // A new repository reads the test back from its file path, so the assertion checks
            // what reached disk rather than the in-memory document.
            var reloaded = new FileTestRepository(ApiHost.Container.Resolve<IUnitService>(), new LocalisedResourceService()).OpenTest(test.TestDoc.Uri.LocalPath, null);
            Assert.Equal("Checked after repair", reloaded.TestDoc.Comments["TestNotes"]);
        }

        [Fact]
        public void PrintsFindTheirStylesheetsAndThePreviewReachesAPdf()
        {
            // Each print loads its layout by name from the program folder.
            foreach (var name in new[] { "testInfo.xsl", "RawPlot.xslt", "RawStatistics.xslt", "EnvironmentSensorPrint.xslt", "MaterialTemperaturePrint.xslt", "CompareView.xsl", "EnvironmentCondition_Print.xslt" })
                Assert.True(File.Exists(Path.Combine(ApiHost.Base, name)), name);

            var test = ApiHost.Sample(m_dir);
            PdfPrintService.VirtualMode = true;
            // The information view's preview button (its view model holds WPF collection views): the print service it calls.
            var doc = (CalibrationTestDocument)test.TestDoc;
            new TestInformationPrintService(ApiHost.Container, doc, new LocalisedResourceService()).PrintDoc(doc, true);

            // The PDF folder sits under the system temp path, outside m_dir, so earlier runs can
            // leave files with the same name prefix there. Ordering by write time and taking the
            // last picks the file just printed.
            string pdf = Directory.GetFiles(Path.GetTempPath() + "Lonsbrough", test.TestDoc.Name + "*.pdf").OrderBy(File.GetLastWriteTime).Last();
            // Finding the machine name in the PDF text shows that the sample's data reached the
            // page.
            Assert.Contains("Mill 1", File.ReadAllText(pdf));
        }

        [Fact]
        public void EnvironmentConditionsPreviewPrintsATestWithoutReadings()
        {
            // The sample holds no environmental log, so the conditions table has no rows.
            var test = ApiHost.Sample(m_dir).TestDoc;
            PdfPrintService.VirtualMode = true;
            // Built with null as the second argument. The sample has no log, so the table printed
            // has no rows.
            var conditions = TestConditionsViewModel.CreateDefault(test, null);
            // Writing inside m_dir lets Dispose remove the output.
            conditions.OutputFileName = Path.Combine(m_dir, "conditions.html");

            conditions.ViewPdfCommand.Execute(null);
            Assert.Contains("Mill 1", File.ReadAllText(conditions.OutputFileName));
        }

        [Fact]
        public void CompareSlopeRemovalTakesTheEndPointTrendOut()
        {
            var test = ApiHost.Sample(m_dir);
            // As SlopeRemovalService.InvokeDialog builds it: with the current slope unit (µm/m).
            var operation = new SlopeRemovalOperation(DetrendMethod.EndPointFit, TrendAvgCalcType.RunByRun, SettingsManager.Instance.GetCurrentSlopeUnit());
            operation.Apply(test, "ATA");

            // Every run of the sample rises 1 µm per 100 mm target: nothing but the offset is left,
            // and the stored trend is 0.01 µm/mm in the unit it carries, 10 µm/m.
            foreach (var run in test.TestDoc.Result.Runs)
            {
                var values = run.ChannelMeasurements["ATA"].Select(r => r.Value.ValueOf.Quantity).ToList();
                // Within each run, every value must equal the run's first value to 9 decimal
                // places, meaning only a constant offset is left.
                Assert.All(values, v => Assert.Equal(values[0], v, 9));
            }

            var trend = test.TestDoc.Channels["ATA"].Trend.Value;
            // The unit name is checked as well as the number, so a trend stored as 10 in any other
            // unit fails.
            Assert.Equal("microns_per_metre", trend.Unit.Name);
            Assert.Equal(10, trend.Quantity, 9);
        }

        [Fact]
        public void CombinedReportOrderIsSavedAndLoaded()
        {
            var service = new XmlSortModuleGroupInfoSerializationService();
            var group = new PrintableModulesGroup
            {
                ChannelName = "ATA",
                Modules = new List<AnalysisModuleData>
                {
                    new AnalysisModuleData(new List<ChildrenData> { new ChildrenData { Name = "Plot", IsSelected = true } }, "VDI 2617", 0),
                    new AnalysisModuleData(new List<ChildrenData>(), "ISO 230-2", 1),
                }
            };

            // One group is saved and loaded with the same flag value. Single then requires exactly
            // one group to come back.
            service.Save(true, new List<PrintableModulesGroup> { group });
            var loaded = service.Load(true).Single();

            // Names and positions must come back in saved order, and the first module's child must
            // still be selected.
            Assert.Equal(new[] { "VDI 2617", "ISO 230-2" }, loaded.Modules.Select(m => m.ModuleName));
            Assert.Equal(new[] { 0, 1 }, loaded.Modules.Select(m => m.Position));
            Assert.True(loaded.Modules[0].Children.Single().IsSelected);
        }
    }
}
