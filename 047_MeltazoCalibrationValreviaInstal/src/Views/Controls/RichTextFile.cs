using System.IO;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Markup;

namespace Meltazo.Calibration.Valrevia.Installer.Bootstrapper.Views.Controls
{
    /// <summary>
    /// RichTextBox that creates Document from xaml file located in assembly
    /// Xaml resource has to be added as the embedded resource to project
    /// </summary>
    class RichTextFile : RichTextBox
    {
        /// <summary>
        /// Get/Set
        /// </summary>
        public string EmbeddedResourcePath
        {
            get { return (string)GetValue(FileProperty); }
            set { SetValue(FileProperty, value); }
        }

        /// <summary>
        /// The dependency property is registered under the name EmbeddedResourcePath, which is the
        /// name XAML must use for it.
        /// </summary>
        public static DependencyProperty FileProperty = DependencyProperty.Register("EmbeddedResourcePath", typeof(string), typeof(RichTextFile), new PropertyMetadata(new PropertyChangedCallback(OnFileChanged)));

        /// <summary>
        /// The document is reloaded every time the path changes, and an empty path leaves the
        /// current document as it is.
        /// </summary>
        private static void OnFileChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            RichTextFile textBox = d as RichTextFile;

            if (textBox == null)
                return;

            if (string.IsNullOrEmpty(textBox.EmbeddedResourcePath))
                return;

            // The path is the manifest resource name inside this assembly, and the resource must
            // parse to a FlowDocument root or the cast throws.
            using (var reader = new StreamReader(Assembly.GetExecutingAssembly().GetManifestResourceStream(textBox.EmbeddedResourcePath)))
                textBox.Document = (FlowDocument)XamlReader.Parse(reader.ReadToEnd());
        }
    }
}
