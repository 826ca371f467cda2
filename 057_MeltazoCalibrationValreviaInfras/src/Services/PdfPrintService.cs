using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml;
using System.Xml.Serialization;
using System.Xml.Xsl;
using System.Xml.XPath;
using EvoPdf.HtmlToPdf;
using EvoPdf.HtmlToPdf.PdfDocument;
using Microsoft.Win32;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Print;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Services
{
    using Meltazo.Calibration;

    /// <summary>
    /// PDF print service.
    /// </summary>
    public class PdfPrintService
    {
        /// <summary>
        /// PDF file extension.
        /// </summary>
        public const string PdfExtension = ".pdf";
        #region Fields

        /// <summary>
        /// Base name for ViewPdf output, built once by Initialise from the test information,
        /// channel name or header text, with characters invalid in file names turned into
        /// underscores and ".pdf" appended.
        /// </summary>
        private string m_pdfFileName = string.Empty;

        /// <summary>
        /// PDF registry key.
        /// </summary>
        private RegistryKey m_pdfViewerKey;
        #endregion Fields

        #region Constructors and Destructors

        /// <summary>
        /// Initializes a new instance of the <see cref="PdfPrintService" /> class.
        /// </summary>
        public PdfPrintService(PrintDocumentHeader header)
        {
            // Every public construction path ends in Initialise, so Header, Footer, the viewer key
            // and the file name are always set before any print or view call.
            this.Initialise(header.Title, header.LogoImagePath, header.Information, header.Author, header.ChannelName);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="PdfPrintService" /> class.
        /// </summary>
        public PdfPrintService(string headerText, string logoPath, string testInfomration = "", string author = "", string channelName = "")
        {
            this.Initialise(headerText, logoPath, testInfomration, author, channelName);
        }

        /// <summary>
        ///  Prevents a default instance of the PdfPrintService class from being created.
        /// </summary>
        private PdfPrintService()
        {
            // Viewer-only instance: it reads the viewer key but leaves Header and Footer null, so
            // it suits LaunchPdfViewer and not the methods that render headers and footers.
            m_pdfViewerKey = GetPdfViewerKey();
        }
        #endregion Constructors and Destructors

        #region Properties

        /// <summary>
        /// Gets or sets a value indicating whether [virtual mode].
        /// </summary>
        /// <value>
        /// 	<c>true</c> if [virtual mode]; otherwise, <c>false</c>.
        /// </value>
        public static bool VirtualMode { get; set; }

        /// <summary>
        /// Gets or sets the footer.
        /// </summary>
        /// <value>
        /// The footer.
        /// </value>
        public PrintFooterInfo Footer { get; set; }

        /// <summary>
        /// Gets or sets the header.
        /// </summary>
        /// <value>
        /// The header.
        /// </value>
        public PrintHeaderInfo Header { get; set; }
        #endregion Properties

        #region Public Methods and Operators

        /// <summary>
        /// Creates the viewer.
        /// </summary>
        /// <returns>
        /// The object of  PDF printservice.
        /// </returns>
        public static PdfPrintService CreateViewer()
        {
            return new PdfPrintService();
        }

        /// <summary>
        /// Transforms the XSL.
        /// </summary>
        /// <param name="xmlFileName">Name of the XML file.</param>
        /// <param name="xsltFile">The XSLT file.</param>
        /// <param name="htmlFileName">Name of the HTML file.</param>
        /// <param name="type">Type of the report model.</param>
        /// <param name="printModel">The output file.</param>
        public static void TransformXsl(string xmlFileName, string xsltFile, string htmlFileName, Type type, object printModel)
        {
            // The model is first serialised to XML with the stylesheet path handed to
            // CustomXmlWriter, then that XML is transformed to HTML; the XML file must be closed
            // before XPathDocument reopens it.
            var ser = new XmlSerializer(type);
            XmlTextWriter writer = new CustomXmlWriter(xmlFileName, Encoding.UTF8, xsltFile);
            ser.Serialize(writer, printModel);
            writer.Flush();
            writer.Close();

            XsltArgumentList argumentList = new XsltArgumentList();
            // Both parameters follow the current software locale, so a stylesheet can load its
            // localised strings; a locale of "en" gives the path
            // "Properties/Infrastructure.LibraryResources.en.resx".
            argumentList.AddParam("locale", "", SettingsManager.Instance.SoftwareLocale);
            argumentList.AddParam("localePath", "", "Properties/Infrastructure.LibraryResources." + SettingsManager.Instance.SoftwareLocale + ".resx");

            var xslt = new XslCompiledTransform();
            // XsltSettings(true, false) enables the document() function and keeps embedded script
            // disabled.
            xslt.Load(xsltFile, new XsltSettings(true, false), null);

            var xpath = new XPathDocument(xmlFileName);
            var writer1 = new XmlTextWriter(htmlFileName, Encoding.UTF8);
            writer1.Formatting = Formatting.Indented;
            writer1.Indentation = 3;
            xslt.Transform(xpath, argumentList, writer1, new XmlUrlResolver());
            writer1.Close();
        }

        /// <summary>
        /// Creates the headers and footers for a document made up of many pages.
        /// </summary>
        /// <param name="path">The path to give to the headers and footers</param>
        public void CreateHeaderAndFooters(string path)
        {
            var pdfConverter = new PdfConverter();

            // Set the license key property
            pdfConverter.LicenseKey = "YOUR_EVOPDF_LICENSE_KEY";
            pdfConverter.PdfDocumentOptions.JpegCompressionEnabled = false;
            pdfConverter.PdfDocumentOptions.ShowFooter = true;
            pdfConverter.PdfDocumentOptions.ShowHeader = true;

            // Footer and header files are written into the given directory with these fixed names,
            // which ViewCombinePdf later reads back per report folder.
            this.SetCombineReportFooter(ref pdfConverter, path + "//Footer.html", path + "//Footer.xml");

            this.SetCombineReportHeader(ref pdfConverter, path + "//Header.html", path + "//Header.xml");
        }

        /// <summary>
        /// Launches the PDF viewer.
        /// </summary>
        /// <param name="outFilePath">The out file path.</param>
        public void LaunchPdfViewer(string outFilePath)
        {
            // The viewer path is the default value of the App Paths key; with no key or an empty
            // value, the user gets a localised error in place of a failed process start.
            if ((m_pdfViewerKey == null) || string.IsNullOrEmpty(m_pdfViewerKey.GetValue("").ToString()))
            {
                throw new Exception(LocalisedResourceService.Instance.GetString("PdfBasedPrinting"));
            }

            object val = m_pdfViewerKey.GetValue("");
            // Quotes keep a path containing spaces as a single command-line argument.
            outFilePath = @"""" + outFilePath + @"""";
            Process.Start(new ProcessStartInfo { FileName = val.ToString(), Arguments = outFilePath });
        }

        /// <summary>
        /// Prints the PDF.
        /// </summary>
        /// <param name="htmlFileName">Name of the HTML file.</param>
        /// <param name="landscape">if set to <c>true</c> [landscape].</param>
        public void PrintPdf(string htmlFileName, bool landscape = false)
        {
            #region Generate PDF Document in landscape format

            var pdfConverter = new PdfConverter();

            // Set the license key property
            pdfConverter.LicenseKey = "YOUR_EVOPDF_LICENSE_KEY";
            pdfConverter.PdfDocumentOptions.JpegCompressionEnabled = false;
            pdfConverter.PdfDocumentOptions.ShowFooter = true;
            pdfConverter.PdfDocumentOptions.ShowHeader = true;

            this.SetFooter(ref pdfConverter);

            this.SetHeader(ref pdfConverter);

            if (landscape)
            {
                pdfConverter.PdfDocumentOptions.PdfPageOrientation = PdfPageOrientation.Landscape;
            }

            // Header and footer areas and the orientation must all be set before this call,
            // because they take effect when the page is rendered.
            Document pdfDocument = pdfConverter.GetPdfDocumentObjectFromUrl(htmlFileName);

            // Make this document as the main document from which other documents must be appended
            pdfDocument.AutoCloseAppendedDocs = true;

            // A fixed name in the temp folder: every print overwrites the last one, and the save
            // fails while a viewer still holds that file open.
            string outFilePath = Path.Combine(Path.GetTempPath() + "AnalysisResult.pdf");

            try
            {
                pdfDocument.Save(outFilePath);
            }
            finally
            {
                // close the document
                pdfDocument.Close();
            }

            // Printing goes through the external viewer with "/p", so this method produces no
            // output without a registered viewer.
            this.LaunchPdfViewerInPrintMode(outFilePath);

            #endregion
        }

        /// <summary>
        /// Views the combine PDF.
        /// </summary>
        /// <param name="htmlFileNames">The HTML file names.</param>
        /// <param name="printTime">The print Time.</param>
        public void ViewCombinePdf(List<string> htmlFileNames, string printTime)
        {
            string destinationDir = string.Empty;
            string outFilePath = string.Empty;

            #region Generate PDF Document in landscape format

            var pdfConverter = new PdfConverter();
            pdfConverter.LicenseKey = "YOUR_EVOPDF_LICENSE_KEY";
            pdfConverter.PdfDocumentOptions.JpegCompressionEnabled = false;
            pdfConverter.PdfDocumentOptions.ShowFooter = true;
            pdfConverter.PdfDocumentOptions.ShowHeader = true;

            var mergeResultPdfDocument = new Document();
            mergeResultPdfDocument.LicenseKey = "YOUR_EVOPDF_LICENSE_KEY";
            mergeResultPdfDocument.AutoCloseAppendedDocs = true;

            foreach (string htmlFileName in htmlFileNames)
            {
                var fi = new FileInfo(htmlFileName);
                // Orientation is chosen per report and is reset on every pass, so no setting
                // carries over from the previous file.
                if (this.IsOrientationIsPortrait(htmlFileName))
                {
                    pdfConverter.PdfDocumentOptions.PdfPageOrientation = PdfPageOrientation.Portrait;
                }
                else
                {
                    pdfConverter.PdfDocumentOptions.PdfPageOrientation = PdfPageOrientation.Landscape;
                }

                // Each report adds its own header and footer area, read from the folder it sits
                // in; Header.html and Footer.html must therefore exist next to every HTML file.
                pdfConverter.PdfHeaderOptions.AddHtmlToPdfArea(new HtmlToPdfArea(fi.DirectoryName + "//Header.html"));
                pdfConverter.PdfFooterOptions.AddHtmlToPdfArea(new HtmlToPdfArea(fi.DirectoryName + "//Footer.html"));

                Document resultPdfDocument = pdfConverter.GetPdfDocumentObjectFromUrl(htmlFileName);

                resultPdfDocument.AutoCloseAppendedDocs = true;
                mergeResultPdfDocument.AppendDocument(resultPdfDocument);
                // Closing each part right after it is appended keeps file handles from piling up
                // across many reports.
                resultPdfDocument.Close();
            }

            destinationDir = this.CreateResultStorageDirectory();
            // CreateResultStorageDirectory has already deleted older PDFs that were not locked, so
            // a revision suffix is only needed when a previous file is still open.
            outFilePath = this.GetAnalysisResultDocName(Path.Combine(destinationDir, "CombineAnalysisDocument.pdf"));

            try
            {
                // Page numbers are stamped after merging so that numbering and the total run
                // across the whole combined document.
                this.AddPageNumber(mergeResultPdfDocument);
                mergeResultPdfDocument.Save(outFilePath);
            }
            finally
            {
                // close the document
                mergeResultPdfDocument.Close();
            }

            if (!VirtualMode)
            {
                this.LaunchPdfViewer(outFilePath);
            }

            var applicationName = "Meltazo CARTO - Explore";
            if (SettingsManager.Instance.ApplicationDatabaseMode == "Beta")
            { 
                applicationName = "Meltazo CARTO - Explore (Beta)";
            }

            // In non-virtual mode, the per-print temp folder named by printTime is removed unless
            // a "Debug" value exists under the application key; a missing key counts as no value.
            if (!VirtualMode && Registry.GetValue(@"HKEY_CURRENT_USER\Software\Meltazo plc\" + applicationName, "Debug", null) == null)
            {
                Directory.Delete(Path.Combine(Path.GetTempPath(), printTime), true);
            }

            #endregion
        }

        /// <summary>
        /// add pages number to result.
        /// </summary>
        /// <param name="mergeResultPdfDocument">The merge result PDF document.</param>
        public void AddPageNumber(Document mergeResultPdfDocument)
        {
            // The page count is read once, so every page shows the same total, for example "3" of
            // "12".
            int pageCount = mergeResultPdfDocument.Pages.Count;
            var htmlfont = new Font(new FontFamily("Arial"), 6, GraphicsUnit.Point);
            PdfFont signatureFieldFont = mergeResultPdfDocument.AddFont(htmlfont, true);
            for (int pageNr = 0; pageNr < pageCount; pageNr++)
            {
                PdfPage currPage = mergeResultPdfDocument.Pages[pageNr];
                string message = string.Format(LocalisedResourceService.Instance.GetSettingsCultureString("Page"), (pageNr + 1).ToString(), pageCount.ToString());
                // Text is placed 10 points from the left and 15 points above the bottom edge, in a
                // 6-point Arial font that is embedded once and shared by all pages.
                var messageElement = new TextElement(10, currPage.PageSize.Height - 15, message, signatureFieldFont);
                currPage.AddElement(messageElement);
            }
        }

        /// <summary>
        /// Views the PDF.
        /// </summary>
        /// <param name="htmlFileName">Name of the HTML file.</param>
        /// <param name="landscape">if set to <c>true</c> [landscape].</param>
        public void ViewPdf(string htmlFileName, bool landscape = false)
        {
            string destinationDir = string.Empty;
            string outFilePath = string.Empty;
            // Suffix counter used only when the path is truncated, giving names such as "<first
            // 240 chars>..1.pdf" and then "..2.pdf".
            var appendNumberInFilename = 1;

            #region Generate PDF Document in landscape format

            var pdfConverter = new PdfConverter();

            // Set the license key property
            pdfConverter.LicenseKey = "YOUR_EVOPDF_LICENSE_KEY";
            pdfConverter.PdfDocumentOptions.JpegCompressionEnabled = false;
            pdfConverter.PdfDocumentOptions.ShowFooter = true;
            pdfConverter.PdfDocumentOptions.ShowHeader = true;

            this.SetFooter(ref pdfConverter);

            this.SetHeader(ref pdfConverter);

            if (landscape)
            {
                pdfConverter.PdfDocumentOptions.PdfPageOrientation = PdfPageOrientation.Landscape;
            }

            Document pdfDocument = pdfConverter.GetPdfDocumentObjectFromUrl(htmlFileName);

            // Make this document as the main document from which other documents must be appended
            pdfDocument.AutoCloseAppendedDocs = true;

            destinationDir = this.CreateResultStorageDirectory();
            outFilePath = this.GetAnalysisResultDocName(Path.Combine(destinationDir, this.m_pdfFileName));

            // Documnet file name is too long "ArgumentException was unhandled by user code;Cannot save to a file whose path is longer than 260 characters."
            // -- Save for documnet file name is to long
            try
            {
                // The trimmed length stays under the 260-character path limit: at most 240
                // characters, plus "..", the number and ".pdf".
                if (outFilePath.Length > 240)
                {
                    // The extension is removed before cutting, so the 240-character cut never
                    // leaves part of ".pdf" inside the name.
                    outFilePath = outFilePath.Replace(PdfPrintService.PdfExtension, string.Empty);
                    outFilePath = outFilePath.Substring(0, 240);
                    outFilePath = outFilePath + ".." + appendNumberInFilename + PdfPrintService.PdfExtension;
                    appendNumberInFilename++;
                    while (File.Exists(outFilePath))
                    {
                        // Only the trailing counter and extension are swapped, for example
                        // "..1.pdf" becomes "..2.pdf", until a name that does not exist yet is
                        // found.
                        outFilePath = outFilePath.Replace((appendNumberInFilename - 1) + PdfPrintService.PdfExtension, string.Empty);
                        outFilePath = outFilePath + appendNumberInFilename + PdfPrintService.PdfExtension;
                        appendNumberInFilename++;
                    }
                }

                pdfDocument.Save(outFilePath);
            }
            finally
            {
                // close the document
                pdfDocument.Close();
            }

            // Documnet file name is too long "ArgumentException was unhandled by user code;Cannot save to a file whose path is longer than 260 characters."
            // -- End
            if (!VirtualMode)
            {
                this.LaunchPdfViewer(outFilePath);
            }

            #endregion
        }
        #endregion Public Methods and Operators

        #region Others

        /// <summary>
        /// Creates the result storage directory.
        /// </summary>
        /// <returns>Result Directory string</returns>
        private string CreateResultStorageDirectory()
        {
            string destinationDir = string.Empty;

            // Result storage Directory
            destinationDir = Path.Combine(new[] { Path.GetTempPath() + "Lonsbrough" });

            if (!Directory.Exists(destinationDir))
            {
                Directory.CreateDirectory(destinationDir);
            }
            else
            {
                // Only PDFs are cleared from the shared folder; a file still open in a viewer
                // cannot be deleted and is skipped.
                string[] pdfFiles = Directory.GetFiles(destinationDir, "*" + PdfExtension);

                foreach (string file in pdfFiles)
                {
                    try
                    {
                        File.Delete(file);
                    }
                    catch (Exception ex)
                    {
                        // in case the fie is already in use
                        System.Diagnostics.Debug.WriteLine(ex.Message);
                    }
                }
            }

            return destinationDir;
        }

        /// <summary>
        /// Gets the analysis result doc name.
        /// </summary>
        /// <param name="outFilePath">The out file path.</param>
        /// <returns>file path including revision number. </returns>
        private string GetAnalysisResultDocName(string outFilePath)
        {
            string currentOutFilePath = string.Empty;
            string originalOutFilePath = string.Empty;
            bool isFileVersionChecked = true;

            var revisionNumber = 1;
            currentOutFilePath = outFilePath;
            originalOutFilePath = outFilePath;

            do
            {
                // Each candidate is built from the base path, never from the last candidate, so
                // the names run "x.pdf", "x_1.pdf", "x_2.pdf" and suffixes never stack.
                if (File.Exists(originalOutFilePath))
                {
                    string revisionNumberString = string.Empty;
                    revisionNumberString = "_" + revisionNumber + PdfExtension;
                    // Replace acts on every ".pdf" in the path, so a folder name containing ".pdf"
                    // would be altered too.
                    originalOutFilePath = currentOutFilePath.Replace(PdfExtension, revisionNumberString);
                    revisionNumber++;
                }
                else
                {
                    isFileVersionChecked = false;
                }
            }
            while (isFileVersionChecked);

            return originalOutFilePath;
        }

        /// <summary>
        /// Gets the PDF viewer key.
        /// </summary>
        /// <returns>Registry key</returns>
        private RegistryKey GetPdfViewerKey()
        {
            try
            {
                // Any missing key along this chain raises a NullReferenceException, which is
                // caught here, so the method returns null instead of throwing.
                return Registry.LocalMachine.OpenSubKey("Software").OpenSubKey("Microsoft").OpenSubKey("Windows").OpenSubKey("CurrentVersion").OpenSubKey("App Paths").OpenSubKey("AcroRd32.exe");
            }
            catch (Exception ex)
            {
                // in case the registry key cannot be read.
                System.Diagnostics.Debug.WriteLine(ex.Message);
                return null;
            }
        }

        /// <summary>
        /// Initializes the specified header text.
        /// </summary>
        /// <param name="headerText">The header text.</param>
        /// <param name="logoPath">The logo path.</param>
        /// <param name="testInfomration">The test information.</param>
        /// <param name="author">The author.</param>
        /// <param name="channelName">Name of the channel.</param>
        private void Initialise(string headerText, string logoPath, string testInfomration, string author, string channelName)
        {
            this.Header = new PrintHeaderInfo
            {
                HeaderLogo = logoPath,
                HeaderText = headerText,
                Information = testInfomration,
                Author = author
            };

            this.Footer = new PrintFooterInfo
            {
                SoftwareInfo = AssemblyInformationProvider.GetLonsbroughVersion(),
                PrintDateValue = DateTime.Now,
                DatePrinted = LocalisedResourceService.Instance.GetSettingsCultureString("DatePrinted")
            };

            m_pdfViewerKey = this.GetPdfViewerKey();

            if (!string.IsNullOrEmpty(testInfomration))
            {
                // File name order: the test information, then the channel name after a space; the
                // header text is used only when both are empty.
                m_pdfFileName = testInfomration.Trim();
            }

            if (!string.IsNullOrEmpty(channelName))
            {
                m_pdfFileName = m_pdfFileName + " " + channelName.Trim();
            }

            if (string.IsNullOrEmpty(m_pdfFileName))
            {
                m_pdfFileName = headerText.Trim();
            }

            // For example "Run 5: A/B" becomes "Run 5_ A_B.pdf"; backslash is also in the set,
            // because inside the brackets "\/" matches either slash.
            m_pdfFileName = Regex.Replace(m_pdfFileName, @"[\/:""*?<>|]", "_") + PdfPrintService.PdfExtension;
        }

        /// <summary>
        /// Determines whether [is orientation portrait] the specified HTML file path.
        /// </summary>
        /// <param name="htmlFilePath">The HTML file path.</param>
        /// <returns>Return True if it is portrait else false.</returns>
        private bool IsOrientationIsPortrait(string htmlFilePath)
        {
            if (File.Exists(htmlFilePath))
            {
                foreach (string files in Directory.GetFiles(Convert.ToString(Directory.GetParent(htmlFilePath))))
                {
                    // A report counts as portrait when any file path in its folder contains
                    // "Portrait", so one marker file marks the whole folder.
                    if (files.Contains("Portrait"))
                    {
                        return true;
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Launches the PDF viewer in print mode.
        /// </summary>
        /// <param name="outFilePath">The out file path.</param>
        private void LaunchPdfViewerInPrintMode(string outFilePath)
        {
            if ((m_pdfViewerKey == null) || string.IsNullOrEmpty(m_pdfViewerKey.GetValue("").ToString()))
            {
                throw new Exception(LocalisedResourceService.Instance.GetString("PdfBasedPrinting"));
            }

            object val = m_pdfViewerKey.GetValue("");
            outFilePath = @"""" + outFilePath + @"""";
            Process.Start(new ProcessStartInfo { FileName = val.ToString(), Arguments = "/p " + outFilePath });
        }

        /// <summary>
        /// Sets the combine report footer.
        /// </summary>
        /// <param name="pdfConverter">The PDF converter.</param>
        /// <param name="footerHtml">The footer HTML.</param>
        /// <param name="footerXml">The footer XML.</param>
        private void SetCombineReportFooter(ref PdfConverter pdfConverter, string footerHtml, string footerXml)
        {
            var ser = new XmlSerializer(typeof(PrintFooterInfo));
            XmlTextWriter writer = new CustomXmlWriter(footerXml, Encoding.UTF8, "Footer.xsl");
            ser.Serialize(writer, this.Footer);
            writer.Flush();
            writer.Close();

            // Instantiate the XSLT transform object
            var xslt = new XslCompiledTransform();

            // Load the XSL
            xslt.Load("Footer.xsl", new XsltSettings(true, false), null);

            // Load the XML document containing the data
            var xpath = new XPathDocument(footerXml);

            // Instantiate an XmlTextWriter object that represents the HTML file
            var writer1 = new XmlTextWriter(footerHtml, System.Text.Encoding.UTF8);

            // Transform the XML to HTML
            xslt.Transform(xpath, null, writer1, new XmlUrlResolver());

            // Close the file writer
            writer1.Close();

            // "&p;" and "&P;" are page tokens that the converter replaces with the current page
            // number and the total page count.
            pdfConverter.PdfFooterOptions.TextArea = new TextArea(10, 30, "Page &p; of &P; ", new Font(new FontFamily("Arial"), 6, GraphicsUnit.Point));

            // Adding the HTML file to the footer
            pdfConverter.PdfFooterOptions.AddHtmlToPdfArea(new HtmlToPdfArea(footerHtml));
        }

        /// <summary>
        /// Sets the combine report header.
        /// </summary>
        /// <param name="pdfConverter">The PDF converter.</param>
        /// <param name="headerHtml">The header HTML.</param>
        /// <param name="headerXml">The header XML.</param>
        private void SetCombineReportHeader(ref PdfConverter pdfConverter, string headerHtml, string headerXml)
        {
            var ser = new XmlSerializer(typeof(PrintHeaderInfo));
            XmlTextWriter writer = new CustomXmlWriter(headerXml, Encoding.UTF8, "Header.xsl");
            ser.Serialize(writer, this.Header);
            writer.Flush();
            writer.Close();

            // Instantiate the XSLT transform object
            var xslt = new XslCompiledTransform();

            // Load the XSL
            xslt.Load("Header.xsl");

            // Load the XML document containing the data
            var xpath = new XPathDocument(headerXml);

            // Instantiate an XmlTextWriter object that represents the HTML file
            var writer1 = new XmlTextWriter(headerHtml, System.Text.Encoding.UTF8);

            // Transform the XML to HTML
            xslt.Transform(xpath, null, writer1, new XmlUrlResolver());

            // Close the file writer
            writer1.Close();

            // Adding the HTML file to the header
            pdfConverter.PdfHeaderOptions.AddHtmlToPdfArea(new HtmlToPdfArea(headerHtml));
        }

        /// <summary>
        /// Sets the footer.
        /// </summary>
        /// <param name="pdfConverter">The PDF converter.</param>
        private void SetFooter(ref PdfConverter pdfConverter)
        {
            string footerHtml = Path.GetTempPath() + "Footer.html";
            string footerXml = Path.GetTempPath() + "Footer.xml";

            var argumentList = new XsltArgumentList();
            argumentList.AddParam("locale", "", SettingsManager.Instance.SoftwareLocale);
            argumentList.AddParam("localePath", "", "Properties/Infrastructure.LibraryResources." + SettingsManager.Instance.SoftwareLocale + ".resx");

            var ser = new XmlSerializer(typeof(PrintFooterInfo));
            XmlTextWriter writer = new CustomXmlWriter(footerXml, Encoding.UTF8, "Footer.xsl");
            ser.Serialize(writer, this.Footer);
            writer.Flush();
            writer.Close();

            // Instantiate the XSLT transform object
            var xslt = new XslCompiledTransform();

            // Load the XSL
            xslt.Load("Footer.xsl", new XsltSettings(true, false), null);

            // Instantiate an XmlTextWriter object that represents the HTML file
            var writer1 = new XmlTextWriter(footerHtml, System.Text.Encoding.UTF8);

            // Transform the XML to HTML
            xslt.Transform(new XPathDocument(footerXml), argumentList, writer1, new XmlUrlResolver());

            // Close the file writer
            writer1.Close();

            // The localised "Page" format receives the page tokens in place of numbers, so the
            // converter fills in the real values on each page.
            var message = string.Format(LocalisedResourceService.Instance.GetSettingsCultureString("Page"), "&p;", "&P;");

            pdfConverter.PdfFooterOptions.TextArea = new TextArea(10, 30, message, new Font(new FontFamily("Arial"), 6f, GraphicsUnit.Point));

            // Adding the HTML file to the footer
            pdfConverter.PdfFooterOptions.AddHtmlToPdfArea(new HtmlToPdfArea(footerHtml));
        }

        /// <summary>
        /// Sets the header.
        /// </summary>
        /// <param name="pdfConverter">The PDF converter.</param>
        private void SetHeader(ref PdfConverter pdfConverter)
        {
            string headerHtml = Path.GetTempPath() + "Header.html";
            string headerXml = Path.GetTempPath() + "Header.xml";
            // The header uses the same steps as the combined report, but writes to the temp folder
            // and passes no locale parameters.
            this.SetCombineReportHeader(ref pdfConverter, headerHtml, headerXml);
        }
        #endregion Others
    }
}
