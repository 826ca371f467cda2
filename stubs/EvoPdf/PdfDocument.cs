// Stand-in for EvoPdf's PDF document model (EvoPdf.HtmlToPdf.PdfDocument): pages of positioned text, appending
// documents and saving as a PDF 1.4 file with the standard Helvetica font.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;

namespace EvoPdf.HtmlToPdf.PdfDocument
{
    public class PdfFont
    {
        internal PdfFont(float size)
        {
            Size = size;
        }

        internal float Size { get; private set; }
    }

    public class TextElement
    {
        /// <summary>Text at x, y points from the page's top left corner.</summary>
        public TextElement(float x, float y, string text, PdfFont font)
        {
            X = x;
            Y = y;
            Text = text ?? string.Empty;
            Font = font ?? new PdfFont(10f);
        }

        internal float X { get; private set; }
        internal float Y { get; private set; }
        internal string Text { get; private set; }
        internal PdfFont Font { get; private set; }
    }

    public class PdfPage
    {
        internal readonly List<TextElement> Elements = new List<TextElement>();

        internal PdfPage(SizeF pageSize)
        {
            PageSize = pageSize;
        }

        public SizeF PageSize { get; private set; }

        public void AddElement(TextElement element)
        {
            Elements.Add(element);
        }
    }

    public class PdfPageCollection
    {
        internal readonly List<PdfPage> Pages = new List<PdfPage>();

        public int Count { get { return Pages.Count; } }

        public PdfPage this[int index] { get { return Pages[index]; } }
    }

    public class Document
    {
        private readonly PdfPageCollection m_pages = new PdfPageCollection();

        public string LicenseKey { get; set; }

        public bool AutoCloseAppendedDocs { get; set; }

        public PdfPageCollection Pages { get { return m_pages; } }

        internal PdfPage AddPage(SizeF size)
        {
            var page = new PdfPage(size);
            m_pages.Pages.Add(page);
            return page;
        }

        /// <summary>Fonts are drawn as Helvetica at the given font's size; embedding is not done.</summary>
        public PdfFont AddFont(Font font, bool embed)
        {
            return new PdfFont(font.SizeInPoints);
        }

        public void AppendDocument(Document document)
        {
            m_pages.Pages.AddRange(document.m_pages.Pages);
        }

        /// <summary>
        /// Does nothing in this stub, so AutoCloseAppendedDocs has no effect; EvoPdf's Close
        /// releases the document's resources and, with AutoCloseAppendedDocs set, closes the
        /// appended documents too.
        /// </summary>
        public void Close()
        {
        }

        public void Save(string fileName)
        {
            using (var stream = File.Create(fileName))
                Write(stream);
        }

        private void Write(Stream stream)
        {
            var latin1 = Encoding.GetEncoding("ISO-8859-1");
            var offsets = new List<long>();
            var output = new MemoryStream();
            Action<string> write = s => { var b = latin1.GetBytes(s); output.Write(b, 0, b.Length); };
            Action<int, string> obj = (number, body) =>
            {
                offsets.Add(output.Position);
                write(number + " 0 obj\n" + body + "\nendobj\n");
            };

            int pageCount = m_pages.Count;
            // Objects: 1 catalog, 2 page tree, 3 font, then a page and its content stream for each page.
            write("%PDF-1.4\n");
            obj(1, "<< /Type /Catalog /Pages 2 0 R >>");
            obj(2, "<< /Type /Pages /Kids [" + string.Join(" ", Enumerable.Range(0, pageCount).Select(i => (4 + 2 * i) + " 0 R")) + "] /Count " + pageCount + " >>");
            obj(3, "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>");
            for (int i = 0; i < pageCount; i++)
            {
                var page = m_pages[i];
                obj(4 + 2 * i, "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 " + N(page.PageSize.Width) + " " + N(page.PageSize.Height)
                    + "] /Resources << /Font << /F1 3 0 R >> >> /Contents " + (5 + 2 * i) + " 0 R >>");
                var content = new StringBuilder();
                foreach (var element in page.Elements)
                {
                    float baseline = page.PageSize.Height - element.Y - element.Font.Size;
                    content.Append("BT /F1 ").Append(N(element.Font.Size)).Append(" Tf ").Append(N(element.X)).Append(' ').Append(N(baseline))
                           .Append(" Td (").Append(Escape(element.Text)).Append(") Tj ET\n");
                }
                string text = content.ToString();
                obj(5 + 2 * i, "<< /Length " + latin1.GetByteCount(text) + " >>\nstream\n" + text + "endstream");
            }

            long xref = output.Position;
            int count = offsets.Count + 1;
            var table = new StringBuilder("xref\n0 " + count + "\n0000000000 65535 f \n");
            foreach (var offset in offsets)
                table.Append(offset.ToString("D10", CultureInfo.InvariantCulture)).Append(" 00000 n \n");
            table.Append("trailer\n<< /Size " + count + " /Root 1 0 R >>\nstartxref\n" + xref + "\n%%EOF\n");
            write(table.ToString());
            output.Position = 0;
            output.CopyTo(stream);
        }

        private static string N(float value)
        {
            return value.ToString("0.##", CultureInfo.InvariantCulture);
        }

        /// <summary>PDF string escapes; characters outside Latin-1 become '?'.</summary>
        private static string Escape(string text)
        {
            var sb = new StringBuilder();
            foreach (char c in text)
            {
                if (c == '(' || c == ')' || c == '\\')
                    sb.Append('\\').Append(c);
                else if (c < 32 || c > 255)
                    sb.Append(c == '\t' ? ' ' : '?');
                else
                    sb.Append(c);
            }
            return sb.ToString();
        }
    }
}
