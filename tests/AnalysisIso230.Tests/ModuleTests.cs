/*
 * Runs the ISO 230-2 analysis services and several analysis modules on the shared synthetic test
 * and checks their results against the hand calculation in SyntheticTest. The static constructor
 * prepares the settings and unit service once, before any test runs. Container builds the Unity
 * container that each module's constructor receives. Analysed and Value run the 1988-style ISO
 * 230-2 service on the Linear channel and read one result quantity by key. Further tests cover the
 * 2014 feature rows and their PDF report, naming and licence checks across eight module types, and
 * how the ISO 230-6 module places its view.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Meltazo.Calibration.Valrevia.Infrastructure.Constants;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.AnalysisSpecs;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Print;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Iso230.Part2.Printing;
using Meltazo.Calibration.Valrevia.Iso230.Part2.ViewModels;
using Meltazo.Calibration.Valrevia.Iso230_2_2014;
using Meltazo.Calibration.Valrevia.Model.Analysis;
using Meltazo.Calibration.UnitService.Interface;
using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using Xunit;
using Iso230Service = Meltazo.Calibration.Valrevia.Iso230.Part2.Analysis.AnalysisService;

namespace AnalysisIso230.Tests
{
    public class ModuleTests
    {
        /// <summary>
        /// The synthetic runs give standard deviations of √2, so most expected values are whole
        /// multiples of this.
        /// </summary>
        private static readonly double R2 = Math.Sqrt(2);
        /// <summary>
        /// One instance serves both as the services' constructor argument and as the container's
        /// IStringService, so both see the same strings.
        /// </summary>
        private static readonly IStringService Strings = new LocalisedResourceService();

        /// <summary>
        /// Runs once, before the first test touches the class. IsUsingLocalFile is set before the
        /// manager is built so that the setting applies to it.
        /// </summary>
        static ModuleTests()
        {
            // As the analysis program starts: settings through the XML serialisation service,
            // here the local file beside the program.
            SettingsManager.IsUsingLocalFile = true;
            // The constructed manager is not kept; the next line reaches it through
            // SettingsManager.Instance.
            new SettingsManager(new XmlSerializationService());
            // Unit conversions during analysis then use the same catalogue that SyntheticTest
            // builds its documents from.
            SettingsManager.Instance.UnitService = SyntheticTest.Units;
        }

        /// <summary>
        /// Each call returns a fresh container, so registrations added by one test, as in the ISO
        /// 230-6 test, never reach another.
        /// </summary>
        private static IUnityContainer Container()
        {
            var container = new UnityContainer();
            container.RegisterInstance<IEventAggregator>(new EventAggregator());
            container.RegisterInstance<IStringService>(Strings);
            return container;
        }

        /// <summary>
        /// A new service for each call keeps results from one analysis separate from the next.
        /// </summary>
        private static Iso230Service Analysed(Meltazo.Calibration.Valrevia.Model.Test.AnalysisTestDocument test)
        {
            var s = new Iso230Service(Strings);
            s.Analyse(test, SyntheticTest.Channel);
            return s;
        }

        private static double Value(Iso230Service s, string key)
        {
            // The quantity is read in the result's current unit, which is micrometres until
            // ChangeAnalysisUnits converts it.
            return s.AnalysisResult.Results[key].Value.Quantity;
        }

        /// <summary>
        /// With one forward run, s+ = 0 at every target, so R+ = 0. A+ and E+ both become the
        /// spread of the means, 5 - 1 = 4.
        /// </summary>
        [Fact]
        public void ADirectionWithOneRunHasNoRepeatabilityAndAEqualsE()
        {
            // Forward has only its first run: means 1, 2, 5 and no spread.
            var s = Analysed(SyntheticTest.Create(SyntheticTest.Forward.Take(1).ToArray()));

            Assert.Equal(0, Value(s, "RepeatabilityR +"));
            Assert.Equal(4, Value(s, "SysDevE +"), 9);
            Assert.Equal(4, Value(s, "OverallAccuracy +"), 9);
            // The reverse runs are unchanged: R- = 4·s-, with s- = √2 at targets 0 and 2, gives
            // 4√2.
            Assert.Equal(4 * R2, Value(s, "RepeatabilityR -"), 9);

            // One run each way: a bidirectional test with one run reports no accuracy.
            s = Analysed(SyntheticTest.Create(SyntheticTest.Forward.Take(1).ToArray(), SyntheticTest.Reverse.Take(1).ToArray()));
            Assert.Equal(new[] { 0.0, 0, 0 }, new[] { "OverallAccuracy", "OverallAccuracy +", "OverallAccuracy -" }.Select(k => Value(s, k)));
            // One run each way, forward 1 2 5 and reverse -1 0 2: reversals 2, 2, 3, so the
            // largest is 3.
            Assert.Equal(3, Value(s, "LblReversal"), 9);
        }

        [Fact]
        public void MissingTargetReadingsAndMissingTestAreHandled()
        {
            // The first forward run lost its reading at the first target: that target's forward
            // statistics come from the second run alone.
            var test = SyntheticTest.Create();
            // The replacement reading is flagged invalid (false). The flag, not the default value,
            // is what removes it from the statistics.
            test.TestDoc.Result.Runs[0].ChannelMeasurements[SyntheticTest.Channel][0].Value = new Meltazo.Calibration.Reading<Meltazo.Calibration.UnitService.Interface.Measurement>(default(Meltazo.Calibration.UnitService.Interface.Measurement), false);
            var s = Analysed(test);
            // Target 0 keeps only the second run's reading 3, so the mean is 3 and the spread of a
            // single value is 0.
            Assert.Equal(3, s.ForwardMeanDeviations[0].Quantity, 9);
            Assert.Equal(0, s.ForwardStd2Deviations[0].Quantity, 9);

            // A null test is refused with ArgumentException before any analysis.
            Assert.Throws<ArgumentException>(() => new Iso230Service(Strings).Analyse(null, SyntheticTest.Channel));
            // The synthetic document holds only the Linear channel, so asking for Angular fails on
            // the channel lookup.
            Assert.Throws<KeyNotFoundException>(() => new Iso230Service(Strings).Analyse(SyntheticTest.Create(), "Angular"));
        }

        [Fact]
        public void ResultsChangeToAnotherUnit()
        {
            var s = Analysed(SyntheticTest.Create());

            // The conversion divides every result by 1000, from micrometres to millimetres.
            s.ChangeAnalysisUnits(SyntheticTest.Units.FindUnit("millimetres", "UT_LENGTH"));

            // 3 + 4√2 µm is the hand-calculated A, and the 3 µm reversal becomes 0.003 mm.
            Assert.Equal((3 + 4 * R2) / 1000, Value(s, "OverallAccuracy"), 12);
            Assert.Equal(0.003, Value(s, "LblReversal"), 12);
            // SysDevE is not one of the values checked above; its unit shows that the conversion
            // also reaches results beyond those two.
            Assert.Equal("millimetres", s.AnalysisResult.Results["SysDevE"].Value.Unit.Name);
        }

        [Fact]
        public void Iso230_2_2014_ListsFeaturesAndBlanksASingleRun()
        {
            var s = new AnalysisServiceIso2014(Strings);
            s.Analyse(SyntheticTest.Create(), SyntheticTest.Channel);
            ArrayList all = new ArrayList(), set1 = new ArrayList(), set2 = new ArrayList();

            // set1 and set2 are passed by ref, so UpdateFeatures may replace the lists rather than
            // only fill them.
            AnalysisFeatureService.UpdateFeatures(SyntheticTest.Create().TestDoc, Strings, s.AnalysisResult.Results, SyntheticTest.Channel, all, ref set1, ref set2);

            var rows = all.Cast<FeatureViewModel>().ToList();
            // Six rows, split three and three between the two sets.
            Assert.Equal(6, rows.Count);
            Assert.Equal(3, set1.Count);
            Assert.Equal(3, set2.Count);
            // The check reads only the leading digit, whatever number of decimals the row is
            // formatted with. E = 5 is the only hand-calculated result with a whole part of 5.
            Assert.StartsWith("5.", rows[2].BidirectionalValue);
            Assert.StartsWith("3.", rows[3].BidirectionalValue);

            var single = SyntheticTest.Create(SyntheticTest.Forward.Take(1).ToArray(), SyntheticTest.Reverse.Take(1).ToArray());
            s.Analyse(single, SyntheticTest.Channel);
            // Cleared so that the indices below refer only to the rows of this second call.
            all.Clear();
            AnalysisFeatureService.UpdateFeatures(single.TestDoc, Strings, s.AnalysisResult.Results, SyntheticTest.Channel, all, ref set1, ref set2);
            // With a single run in each direction, the first row shows no forward value and the
            // second no bidirectional value, while the third still has one.
            Assert.Equal("", ((FeatureViewModel)all[0]).ForwardValue);
            Assert.Equal("", ((FeatureViewModel)all[1]).BidirectionalValue);
            Assert.NotEqual("", ((FeatureViewModel)all[2]).BidirectionalValue);
        }

        [Fact]
        public void Iso230_2_PrintsItsReportThroughItsStylesheetToPdf()
        {
            var module = new Meltazo.Calibration.Valrevia.Iso230.Part2.AnalysisModule(Container());
            var test = SyntheticTest.Create();
            // The keys are compared in order, so the module must list exactly these three reports
            // in this sequence.
            Assert.Equal(new[] { "GraphPlotTitle", "TripletPlotTitle", "StatisticsTableTitle" }, module.GetPrintableReportNames(test).Keys);

            // The statistics view model itself holds WPF collection views, which do not load
            // here: its print model is filled with the 2014 feature rows and printed as it does.
            var s = new AnalysisServiceIso2014(Strings);
            s.Analyse(test, SyntheticTest.Channel);
            ArrayList rows = new ArrayList(), set1 = new ArrayList(), set2 = new ArrayList();
            AnalysisFeatureService.UpdateFeatures(test.TestDoc, Strings, s.AnalysisResult.Results, SyntheticTest.Channel, rows, ref set1, ref set2);
            // Name and Year together must form the "ISO 230-2 2014" text that the last assertions
            // look for in the PDF.
            var model = new StatisticsPrintModel { AnalysisName = s.Name + " " + s.Year, CharacteristicName = SyntheticTest.Channel };
            model.AnalysisFeatures.AddRange(rows.Cast<FeatureViewModel>());
            // A new GUID folder for each run keeps repeated or parallel runs from overwriting each
            // other's files.
            string dir = Path.Combine(Path.GetTempPath(), "AnalysisIso230.Tests", Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            string html = Path.Combine(dir, "ISO230_2_StatsPrint.html");

            // As PrintDocument does; its page header needs the analysis program's exe beside it,
            // so the PDF is made here by the converter that PdfPrintService uses.
            PdfPrintService.TransformXsl(Path.Combine(dir, "ISO230_2_StatsPrint.xml"), "ISO230_2_2014Statistics.xsl", html, typeof(StatisticsPrintModel), model);
            string pdf = Path.Combine(dir, "report.pdf");
            new EvoPdf.HtmlToPdf.PdfConverter().GetPdfDocumentObjectFromUrl(html).Save(pdf);

            // The PDF is read as plain text; the checks below search that raw file content.
            string text = File.ReadAllText(pdf);
            Assert.Contains("ISO 230-2 2014", text);
            // The first row's reverse value must appear in parentheses in the printed report.
            Assert.Contains("(" + ((FeatureViewModel)rows[0]).ReverseValue + ")", text);
        }

        /// <summary>
        /// Each object[] holds the single Type argument passed to the theory below, one case per
        /// module.
        /// </summary>
        public static IEnumerable<object[]> Modules()
        {
            yield return new object[] { typeof(Meltazo.Calibration.Valrevia.Iso230.Part2.AnalysisModule) };
            yield return new object[] { typeof(Meltazo.Calibration.Valrevia.Iso230.Part2.V1988.AnalysisModule) };
            yield return new object[] { typeof(Meltazo.Calibration.Valrevia.Iso230.Part2.V2006.AnalysisModule) };
            yield return new object[] { typeof(AnalysisModuleIso2014) };
            yield return new object[] { typeof(Meltazo.Calibration.Valrevia.Jis6190.Part2.V2008.AnalysisModule) };
            yield return new object[] { typeof(Meltazo.Calibration.Valrevia.Jis6192.AnalysisModule) };
            yield return new object[] { typeof(Analysis.GB17421_2.GB_17421_2_AnalysisModule) };
            yield return new object[] { typeof(Meltazo.Calibration.Valrevia.Asme554.V2005.Analysis.AnalysisModule) };
        }

        [Theory]
        [MemberData(nameof(Modules))]
        public void EveryModuleIsNamedPrintsInTheCombinedReportAndIsRefusedWithoutALicence(Type moduleType)
        {
            // Each listed module type needs a public constructor that accepts the container;
            // otherwise CreateInstance throws.
            var module = (IAnalysisModule)Activator.CreateInstance(moduleType, Container());
            // The trimmed short name must start with a capital letter and end with a space
            // followed by four digits.
            Assert.Matches("^[A-Z].* [0-9]{4}$", module.ShortName.Trim());

            // The combined report takes the modules that are IAnalysisPrintModule.
            Assert.NotEmpty(((IAnalysisPrintModule)module).GetPrintableReportNames(SyntheticTest.Create()));

            // Single requires exactly one licence specification per module.
            var licence = module.Specifications.OfType<InvalidLicenceSpec>().Single();
            // No licence is available where these tests run, so the check throws instead of
            // returning a conformance.
            Assert.Throws<UnauthorizedAccessException>(() => licence.IsStatisfied());
        }

        [Fact]
        public void OnALinearTestNoSpecificationOfAsme554OrIso230_2AnswersNotApplicable()
        {
            // The rule the combined report (032) and the review toolbar (035) offer a module by: no
            // specification answers NotApplicable for the channel (032's view model holds WPF types,
            // which do not load here). Both modules end at their licence check, which refuses here.
            var inputs = new List<AnalysisInput> { new AnalysisInput(SyntheticTest.Create().TestDoc, SyntheticTest.Channel) };
            // Both modules get separate containers, so neither sees the other's registrations.
            foreach (var module in new IAnalysisModule[] { new Meltazo.Calibration.Valrevia.Asme554.V2005.Analysis.AnalysisModule(Container()), new Meltazo.Calibration.Valrevia.Iso230.Part2.AnalysisModule(Container()) })
            {
                var answers = new List<SpecificationConformance>();
                // The loop must end in the licence exception. Every answer collected before that
                // point stays in the list for the check below.
                Assert.Throws<UnauthorizedAccessException>(() =>
                {
                    foreach (var spec in module.Specifications)
                    {
                        // The inputs are set before IsStatisfied because each specification
                        // evaluates the test documents it is given.
                        spec.Inputs = inputs;
                        answers.Add(spec.IsStatisfied());
                    }
                });
                Assert.DoesNotContain(SpecificationConformance.NotApplicable, answers);
            }
        }

        /// <summary>The container's named view (the program's views are WPF controls, which do not load here).</summary>
        private class View : IView
        {
            /// <summary>
            /// Settable so that the module can assign its view model and the test can read it back.
            /// </summary>
            public object DataContext { get; set; }
        }

        private class Repositories : ITestRepositoryProvider
        {
            /// <summary>
            /// Starting with an empty delegate lets the event be raised without a null check.
            /// </summary>
            public event EventHandler CurrentChanged = delegate { };
            public ITestRepository Current { get; set; }
        }

        [Fact]
        public void Iso230_6_FromTheReviewToolbarOpensTheDiagonalTypeSelection()
        {
            var container = Container();
            var regions = new RegionManager();
            container.RegisterInstance<IRegionManager>(regions);
            container.RegisterInstance<IUnitService>(SyntheticTest.Units);
            container.RegisterInstance<ITestRepositoryProvider>(new Repositories());
            // No dialog opens on this path.
            container.RegisterInstance<IOpenFileDialogService>(null);
            container.RegisterInstance<IModalDialogService>(null);
            var view = new View();
            // With a container-controlled lifetime, every resolve of this name returns this same
            // instance, which lets the assertions use Assert.Same.
            container.RegisterInstance<IView>("ISO230_6_DiagonalTypeSelectionView", view, new ContainerControlledLifetimeManager());
            var module = new Meltazo.Calibration.Valrevia.Iso230.Part6.AnalysisModule(container);

            // As ReviewController runs the module chosen on the toolbar.
            module.Analyse(SyntheticTest.Create(), null, SyntheticTest.Channel, null, null);

            Assert.Same(module.DiagonalTypeSelectionViewModel, view.DataContext);
            // The module adds the view to MainRegion under the view name spelled exactly as given
            // here.
            Assert.Same(view, regions.Regions["MainRegion"].GetView("DiagonalTypeSelectionVIew"));
        }
    }
}
