/*
 * Checks the analysis modules as a group and one print path from end to end. A theory builds each
 * listed module type with the shared container and checks its short name, its report list and its
 * refused licence. A second test runs the ASME plot analysis and fills the print model by hand. It
 * renders the model through the XSL stylesheet to HTML, converts that to a PDF and searches the
 * raw PDF text.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using Meltazo.Calibration.Valrevia.Asme554.Analysis;
using Meltazo.Calibration.Valrevia.Asme554.Printing;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.UnitService.Interface;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.AnalysisSpecs;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Unity;
using Xunit;
using static AnalysisIso230.Tests.SyntheticTest;
using static AnalysisModules.Tests.AnalysisTests;

namespace AnalysisModules.Tests
{
    public class ModuleTests
    {
        /// <summary>
        /// Pairs each module type with the short name it must report, and each pair becomes one run
        /// of the theory.
        /// </summary>
        public static IEnumerable<object[]> Modules()
        {
            yield return new object[] { typeof(Meltazo.Calibration.Valrevia.Asme554.Asme554Module), "ASME B5.54 1992" };
            yield return new object[] { typeof(Meltazo.Calibration.Valrevia.Vdi3341.Vdi3441Module), "VDI 3441 1977" };
            yield return new object[] { typeof(Meltazo.Calibration.Valrevia.Analysis.Vdi2617.AnalysisModule), "VDI 2617 1989" };
            yield return new object[] { typeof(Meltazo.Calibration.Valrevia.Analysis.Vdi2617.TemplateAnalysisModule), "VDI 2617 Template 1989" };
            yield return new object[] { typeof(Meltazo.Calibration.Valrevia.Meltazo.EvvaRelModule), "Meltazo 2012" };
            yield return new object[] { typeof(Meltazo.Calibration.Valrevia.Meltazo.MeltazoStraightnessModule), "Meltazo Straightness 2012" };
            yield return new object[] { typeof(Meltazo.Calibration.Analysis.Iso10360.Iso10360_AnalysisModule), "ISO 10360-1 2000" };
        }

        [Theory]
        [MemberData(nameof(Modules))]
        public void EveryModuleIsNamedListsItsReportsAndIsRefusedWithoutALicence(Type moduleType, string shortName)
        {
            // Each module type needs a constructor that takes the container.
            var module = (IAnalysisModule)Activator.CreateInstance(moduleType, Container());
            Assert.Equal(shortName, module.ShortName);
            // The cast fails for any listed module that does not also implement the print
            // interface.
            Assert.NotEmpty(((IAnalysisPrintModule)module).GetPrintableReportNames(Create()));

            // Single requires exactly one invalid-licence specification per module.
            var licence = module.Specifications.OfType<InvalidLicenceSpec>().Single();
            // Asking whether it is satisfied throws instead of giving an answer.
            Assert.Throws<UnauthorizedAccessException>(() => licence.IsStatisfied());
        }

        [Fact]
        public void Asme554_PrintsItsPlotReportThroughItsStylesheetToPdf()
        {
            var s = new Asme554PlotAnalysis { TargetUnit = Units.FindUnit("millimetres", "UT_LENGTH") };
            s.Analyse(Create(), Channel);

            // As PlotViewModel.Print fills its print model (the view model itself holds WPF
            // collection views, which do not load here).
            var model = new AsmePlotPrinting
            {
                AnalysisName = s.Name + " " + s.Year,
                AnalysisFeatures = s.AnalysisResult.Results.Select(f => new FormattedReading { Name = f.Key, FormattedValue = f.Value.Value.ToString(3, CultureInfo.InvariantCulture) }).ToList()
            };
            // A fresh folder per run holds the XML, HTML and PDF files.
            string dir = Path.Combine(Path.GetTempPath(), "AnalysisModules.Tests", Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            string html = Path.Combine(dir, "ASME_554_Print.html");
            // The named stylesheet turns the print model into the HTML file, with the XML path as
            // the intermediate file.
            PdfPrintService.TransformXsl(Path.Combine(dir, "ASME_554_Print.xml"), "ASME_554_Plot.xsl", html, typeof(AsmePlotPrinting), model);
            string pdf = Path.Combine(dir, "report.pdf");
            new EvoPdf.HtmlToPdf.PdfConverter().GetPdfDocumentObjectFromUrl(html).Save(pdf);

            // The PDF is read as plain text. PDF literal strings sit in parentheses, so the
            // bracketed checks look for whole text runs, such as the feature name and its value to
            // 3 decimals.
            string text = File.ReadAllText(pdf);
            Assert.Contains("ASME B5.54 1992", text);
            Assert.Contains("(LinearDisplacementAccuracy)", text);
            Assert.Contains("(5.000)", text);
        }
    }
}
