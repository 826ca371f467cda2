/*
 * Loads graph colours by XML deserialisation from a file in the Resources folder, named by
 * StyleName, and caches the result in a static instance. When the file is missing, defaults are
 * built and written to it. Setting StyleName to a different value marks the cache stale, and the
 * next GetInstance call rebuilds it. GraphFactory reads its colours from this instance in static
 * initialisers, so those colours are fixed from its first use.
 */
using System.IO;
using System.Windows.Media;
using System.Xml.Serialization;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Graph
{
    /// <summary>
    /// Contains style values
    /// </summary>
    public class GraphStyle
    {
        private static GraphStyle m_style;
        private static bool m_styleChanged;
        private static string m_styleName;

        private GraphStyle()
        {
        }

        private GraphStyle(string name)
        {
            // The path is relative to the process working directory.
            var uri = new FileInfo(@".\Resources\" + name);
            if (uri.Exists)
            {
                var xmlSerializer = new XmlSerializer(typeof(GraphStyleItems));
                TextReader configReader = new StreamReader(uri.FullName);
                StyleItems = (GraphStyleItems)xmlSerializer.Deserialize(configReader);
                configReader.Close();
            }
            else
            {
                StyleItems = new GraphStyleItems();
                // Defaults are written so that later loads find a file. IOExceptions during the
                // write are swallowed, and the in-memory defaults stay in use.
                SaveSettings(uri);
            }

            // Clearing the flag lets GetInstance reuse this instance until StyleName changes
            // again.
            m_styleChanged = false;
        }

        public static string StyleName
        {
            get { return m_styleName; }
            set
            {
                // Only a different value marks the style as changed, so reassigning the current
                // name keeps the cached instance.
                if (m_styleName != value)
                {
                    m_styleChanged = true;
                }
                m_styleName = value;
            }
        }

        public GraphStyleItems StyleItems { get; private set; }

        /// <summary>
        /// Returns an instance of the GraphStyle class.
        /// </summary>
        /// <returns></returns>
        public static GraphStyle GetInstance()
        {
            // Rebuilds when nothing is cached, or when a non-null name has changed. Changing
            // StyleName to null keeps the old instance and leaves the flag set.
            if (m_style == null || (m_styleName != null && m_styleChanged))
            {
                m_style = new GraphStyle(m_styleName);
            }
            return m_style;
        }

        private void SaveSettings(FileInfo configFile)
        {
            var xmlSerializer = new XmlSerializer(typeof(GraphStyleItems));
            try
            {
                TextWriter configReader = new StreamWriter(configFile.FullName);
                xmlSerializer.Serialize(configReader, StyleItems);
                configReader.Close();
            }
            catch (IOException)
            { }
        }

    }

    public class GraphStyleItems
    {
        /// <summary>
        /// These defaults apply when no file exists. XmlSerializer also runs this constructor
        /// before applying file values, so elements missing from the file keep these colours.
        /// </summary>
        public GraphStyleItems()
        {
            //initialise defaults
            Background = Colors.White;
            TextColour = Colors.Black;
            MajGridColour = Colors.Gray;
            MinGridColour = Colors.Gray;
            TitleColour = Colors.Black;
            AreaGraphColour = Colors.Aquamarine;
            AxesColour = Colors.Black;
            DefaultColour = Colors.DarkGray;
            SeriesColours = new System.Collections.Generic.List<Color>();
        }

        public Color Background { get; set; }

        public Color TextColour { get; set; }

        public Color MajGridColour { get; set; }

        public Color MinGridColour { get; set; }

        public Color TitleColour { get; set; }

        public Color AreaGraphColour { get; set; }

        public Color AxesColour { get; set; }

        public Color DefaultColour { get; set; }

        [XmlElement(Type = typeof(Color))]
        public System.Collections.Generic.List<Color> SeriesColours { get; set; }
    }
}
