/*
 * Fills a rich text box from a XAML flow document stored as a resource in the executing assembly,
 * and loads it again whenever the resource path property changes.
 */
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Markup;

namespace Meltazo.Calibration.Jalvifen.Views.Controls
{
    internal class RichTextFile : RichTextBox
    {
        public static DependencyProperty FileProperty = DependencyProperty
            .Register("EmbeddedResourcePath", typeof(string), typeof(RichTextFile), new PropertyMetadata(OnFileChanged));

        private static void OnFileChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (!(d is RichTextFile richTextFile))
            {
                return;
            }

            // An empty or cleared path leaves the current document as it is.
            if (string.IsNullOrEmpty(richTextFile.EmbeddedResourcePath))
            {
                return;
            }

            using (var stream = new StreamReader(
                       Assembly.GetExecutingAssembly()
                           .GetManifestResourceStream(richTextFile.EmbeddedResourcePath)))
            {
                // The whole resource text is parsed at once, and its root element must be a
                // FlowDocument or the cast throws.
                richTextFile.Document = (FlowDocument)XamlReader.Parse(stream.ReadToEnd());
            }
        }


        public string EmbeddedResourcePath
        {
            get { return (string)GetValue(FileProperty); }
            set { SetValue(FileProperty, value); }
        }
    }
}
