// Stand-in for EvoPdf's HTML to PDF converter (EvoPdf.HtmlToPdf): reads the text of an HTML file and lays it out
// on PDF pages with the header and footer areas and texts it is given. Images and styling are left out.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Net;
using System.Text.RegularExpressions;
using EvoPdf.HtmlToPdf.PdfDocument;

namespace EvoPdf.HtmlToPdf
{
    public enum PdfPageOrientation
    {
        Portrait,
        Landscape
    }

    public class PdfDocumentOptions
    {
        /// <summary>
        /// Never read in this stub, which draws no images; in EvoPdf this option turns on JPEG
        /// compression of the images in the PDF.
        /// </summary>
        public bool JpegCompressionEnabled { get; set; }
        public bool ShowHeader { get; set; }
        public bool ShowFooter { get; set; }
        public PdfPageOrientation PdfPageOrientation { get; set; }
    }

    /// <summary>Header or footer: HTML areas and a text area drawn on every page.</summary>
    public class PdfHeaderFooterOptions
    {
        internal readonly List<HtmlToPdfArea> Areas = new List<HtmlToPdfArea>();

        public TextArea TextArea { get; set; }

        public void AddHtmlToPdfArea(HtmlToPdfArea area)
        {
            Areas.Add(area);
        }
    }

    public class HtmlToPdfArea
    {
        public HtmlToPdfArea(string url)
        {
            Url = url;
        }

        public string Url { get; private set; }
    }

    /// <summary>Text at a position of its area; "&amp;p;" and "&amp;P;" become the page number and count.</summary>
    public class TextArea
    {
        public TextArea(float x, float y, string text, Font font)
        {
            X = x;
            Y = y;
            Text = text;
            FontSize = font == null ? 10f : font.SizeInPoints;
        }

        public float X { get; private set; }
        public float Y { get; private set; }
        public string Text { get; private set; }
        internal float FontSize { get; private set; }
    }

    public class PdfConverter
    {
        /// <summary>Height in points of the header and footer bands.</summary>
        private const float BandHeight = 50f;
        private const float Margin = 36f;
        private const float BodyFontSize = 9f;

        public PdfConverter()
        {
            PdfDocumentOptions = new PdfDocumentOptions();
            PdfHeaderOptions = new PdfHeaderFooterOptions();
            PdfFooterOptions = new PdfHeaderFooterOptions();
        }

        /// <summary>
        /// This stub only stores the key and the output is the same without it; EvoPdf checks the
        /// key and runs as an evaluation version when it is missing or invalid.
        /// </summary>
        public string LicenseKey { get; set; }
        public PdfDocumentOptions PdfDocumentOptions { get; private set; }
        public PdfHeaderFooterOptions PdfHeaderOptions { get; private set; }
        public PdfHeaderFooterOptions PdfFooterOptions { get; private set; }

        /// <summary>Converts the HTML file at <paramref name="url"/> (a path or file URL) into a document.</summary>
        public Document GetPdfDocumentObjectFromUrl(string url)
        {
            var size = PdfDocumentOptions.PdfPageOrientation == PdfPageOrientation.Landscape ? new SizeF(842f, 595f) : new SizeF(595f, 842f);
            var header = PdfDocumentOptions.ShowHeader ? PdfHeaderOptions.Areas.SelectMany(a => HtmlText.Lines(a.Url)).ToList() : new List<string>();
            var footer = PdfDocumentOptions.ShowFooter ? PdfFooterOptions.Areas.SelectMany(a => HtmlText.Lines(a.Url)).ToList() : new List<string>();
            float top = PdfDocumentOptions.ShowHeader ? BandHeight : Margin;
            float bottom = size.Height - (PdfDocumentOptions.ShowFooter ? BandHeight : Margin);
            float lineHeight = BodyFontSize * 1.3f;
            int charsPerLine = Math.Max(20, (int)((size.Width - 2 * Margin) / (BodyFontSize * 0.5f)));
            int linesPerPage = Math.Max(1, (int)((bottom - top) / lineHeight));

            var body = HtmlText.Lines(url).SelectMany(l => HtmlText.Wrap(l, charsPerLine)).ToList();
            var document = new Document();
            var font = new PdfFont(BodyFontSize);
            int pageCount = Math.Max(1, (body.Count + linesPerPage - 1) / linesPerPage);
            for (int p = 0; p < pageCount; p++)
            {
                var page = document.AddPage(size);
                // Only the first three text lines of the header HTML are drawn, and below only two
                // footer lines, as plain text; EvoPdf renders the whole header and footer HTML in
                // their areas.
                for (int i = 0; i < header.Count && i < 3; i++)
                    page.AddElement(new TextElement(Margin, Margin / 2 + i * lineHeight, header[i], font));
                foreach (var line in body.Skip(p * linesPerPage).Take(linesPerPage).Select((text, i) => new { text, i }))
                    page.AddElement(new TextElement(Margin, top + line.i * lineHeight, line.text, font));
                float footerTop = size.Height - BandHeight;
                for (int i = 0; i < footer.Count && i < 2; i++)
                    page.AddElement(new TextElement(Margin, footerTop + 5 + i * lineHeight, footer[i], font));
                var textArea = PdfDocumentOptions.ShowFooter ? PdfFooterOptions.TextArea : null;
                if (textArea != null)
                {
                    string text = textArea.Text.Replace("&p;", (p + 1).ToString()).Replace("&P;", pageCount.ToString());
                    page.AddElement(new TextElement(textArea.X, footerTop + textArea.Y, text, new PdfFont(textArea.FontSize)));
                }
            }
            return document;
        }
    }

    internal static class HtmlText
    {
        /// <summary>The text lines of an HTML file: block ends break lines, tags go, entities are decoded.</summary>
        public static IEnumerable<string> Lines(string url)
        {
            string path = url.StartsWith("file:", StringComparison.OrdinalIgnoreCase) ? new Uri(url).LocalPath : url;
            string html = File.ReadAllText(path);
            html = Regex.Replace(html, @"<(script|style|head)\b.*?</\1\s*>", " ", RegexOptions.Singleline | RegexOptions.IgnoreCase);
            html = Regex.Replace(html, @"<br\s*/?>|</(p|div|tr|h[1-6]|li|table|title)\s*>", "\n", RegexOptions.IgnoreCase);
            html = Regex.Replace(html, @"</t[dh]\s*>", "  ", RegexOptions.IgnoreCase);
            html = Regex.Replace(html, @"<[^>]*>", " ");
            return html.Split('\n')
                       .Select(l => Regex.Replace(WebUtility.HtmlDecode(l), @"\s+", " ").Trim())
                       .Where(l => l.Length > 0)
                       .ToList();
        }

        public static IEnumerable<string> Wrap(string line, int width)
        {
            while (line.Length > width)
            {
                int cut = line.LastIndexOf(' ', width);
                if (cut <= 0)
                    cut = width;
                yield return line.Substring(0, cut).TrimEnd();
                line = line.Substring(cut).TrimStart();
            }
            yield return line;
        }
    }
}
