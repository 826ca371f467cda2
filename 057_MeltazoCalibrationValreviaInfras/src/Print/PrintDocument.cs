using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using System;
using System.IO;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Print
{
    /// <summary>
    /// A class to print a document using a XSL stylesheet.
    /// </summary>
    public class PrintDocument<T>
    {
        /// <summary>
        /// Holds the XSL file name as passed in, which is not necessarily a full path.
        /// </summary>
        private string m_xslPath;
        private string m_htmlPath;
        private string m_xmlPath;

        /// <summary>
        /// Initializes a new instance of the <see cref="PrintDocument{T}"/> class.
        /// </summary>
        /// <param name="xsl">Location of the XSL stylesheet.</param>
        /// <param name="xmlPath">Path to save the temporary XML file to.</param>
        /// <param name="htmlPath">Path to save the temporary HTML file to.</param>
        public PrintDocument(string xsl, string xmlPath, string htmlPath)
        {
            m_xslPath = xsl;
            m_xmlPath = xmlPath;
            m_htmlPath = htmlPath;

            // A default empty header, so Print works even if the caller never sets one.
            Header = new PrintDocumentHeader();
        }

        /// <summary>
        /// Gets or sets the header model.
        /// </summary>
        public PrintDocumentHeader Header { get; set; }

        /// <summary>
        /// Convert the model to a PDF and send it to a printer.
        /// </summary>
        /// <param name="dataModel">The model.</param>
        /// /// <param name="layout">The layout of the printed document.</param>
        public void Print(T dataModel, PrintLayout layout = PrintLayout.Landscape)
        {
            //Transform the XML file to an HTML file
            PdfPrintService.TransformXsl(m_xmlPath, m_xslPath, m_htmlPath, dataModel.GetType(), dataModel);

            // Reads the header at print time, so changes made after construction are used.
            PdfPrintService print = new PdfPrintService(Header);

            //Transform the HTML file to a PDF and then Print
            print.PrintPdf(m_htmlPath, layout == PrintLayout.Landscape);
        }

        /// <summary>
        /// Convert the model to a PDF and view it
        /// </summary>
        /// <param name="dataModel">The model.</param>
        /// /// <param name="layout">The layout of the printed document.</param>
        public void ViewPdf(T dataModel, PrintLayout layout = PrintLayout.Landscape)
        {
            //Transform the XML file to an HTML file
            PdfPrintService.TransformXsl(m_xmlPath, m_xslPath, m_htmlPath, dataModel.GetType(), dataModel);
            
            PdfPrintService print = new PdfPrintService(Header);

            //Transform the HTML file to a PDF and then view it
            print.ViewPdf(m_htmlPath, layout == PrintLayout.Landscape);
        }

        /// <summary>
        /// Convert the model to HTML and save files to disk 
        /// </summary>
        /// <param name="dataModel">The model.</param>
        /// /// <param name="layout">The layout of the printed document.</param>
        public void CreateHtml(T dataModel, PrintLayout layout = PrintLayout.Landscape)
        {
            //Transform the XML file to an HTML file
            PdfPrintService.TransformXsl(m_xmlPath, m_xslPath, m_htmlPath, dataModel.GetType(), dataModel);

            PdfPrintService print = new PdfPrintService(Header);

            //Generate the front page, header and footer html.
            FileInfo file = new FileInfo(m_htmlPath);
            // Writes the header and footer files into the folder that holds the HTML output.
            print.CreateHeaderAndFooters(file.DirectoryName);
        }
    }
}
