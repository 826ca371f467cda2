namespace Meltazo.Calibration.Valrevia.Controls
{
    using System.Reflection;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Documents;
    using System.Diagnostics.CodeAnalysis;
    using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
    using System.IO;
    using System.Windows.Markup;

    /// <summary>
    /// Loads a rich text file from an embedded resource (i.e. strings with the ID Text or Content)...
    /// </summary>
    internal class RichTextFile : RichTextBox
    {
        /// <summary>
        /// Registered under the name "EmbeddedResourcePath" so XAML binding and the CLR wrapper
        /// below share one key.
        /// </summary>
        [SuppressMessage("StyleCop.CSharp.MaintainabilityRules", "SA1401:FieldsMustBePrivate", Justification = "Reviewed.")]
        public static DependencyProperty FileProperty =
            DependencyProperty.Register("EmbeddedResourcePath", typeof(string), typeof(RichTextFile),
                new PropertyMetadata(OnFileChanged));

        /// <summary>
        /// Gets or sets the Embedded resource path used to load the text...
        /// </summary>
        public string EmbeddedResourcePath
        {
            get
            {
                return (string)GetValue(FileProperty);
            }

            set
            {
                SetValue(FileProperty, value);
            }
        }

        private static void OnFileChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var rtb = d as RichTextFile;
            // Clearing the path leaves the existing document in place rather than emptying it.
            if (rtb == null || string.IsNullOrEmpty(rtb.EmbeddedResourcePath))
            {
                return;
            }

            var assembly = Assembly.GetExecutingAssembly();
            // The name must match a manifest resource of this assembly exactly; an unknown name
            // gives a null stream and the StreamReader throws.
            using (var reader = new StreamReader(assembly.GetManifestResourceStream(rtb.EmbeddedResourcePath)))
            {
                // The resource must be XAML whose root is a FlowDocument, otherwise the cast
                // fails.
                rtb.Document = (FlowDocument)XamlReader.Parse(reader.ReadToEnd());
            }
        }
    }
}
