using System.Text;
using System.Xml;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Services
{
    /// <summary>
    /// An XML writer that names the XSL stylesheet of the document in an xml-stylesheet
    /// processing instruction after the XML declaration.
    /// </summary>
    public class CustomXmlWriter : XmlTextWriter
    {
        private readonly string m_styleSheet;

        public CustomXmlWriter(string fileName, Encoding encoding, string styleSheet)
            : base(fileName, encoding)
        {
            m_styleSheet = styleSheet;
        }

        public override void WriteStartDocument()
        {
            base.WriteStartDocument();
            WriteProcessingInstruction("xml-stylesheet", "type=\"text/xsl\" href=\"" + m_styleSheet + "\"");
        }

        public override void WriteStartDocument(bool standalone)
        {
            base.WriteStartDocument(standalone);
            WriteProcessingInstruction("xml-stylesheet", "type=\"text/xsl\" href=\"" + m_styleSheet + "\"");
        }
    }
}
