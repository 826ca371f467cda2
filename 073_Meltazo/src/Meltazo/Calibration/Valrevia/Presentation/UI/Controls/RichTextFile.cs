using System.Windows;
using System.Windows.Controls;
using System.IO;

namespace Meltazo.Calibration.Valrevia.Presentation.UI.Controls
{
	/// <summary>
	/// Loads an RTF document from a file path into a Rich Text Box.
	/// </summary>
	public class RichTextFile : RichTextBox
	{
		/// <summary>
		/// Registered under the name FilePath to match the property wrapper, which XAML bindings
		/// depend on.
		/// </summary>
		public static DependencyProperty FileProperty = DependencyProperty.Register("FilePath", typeof(string), typeof(RichTextFile), new PropertyMetadata(OnFileChanged));

		/// <summary>
		/// Gets or sets the full path of the rtf file
		/// </summary>
		public string FilePath
		{
			get { return (string)GetValue(FileProperty); }
			set { SetValue(FileProperty, value); }
		}

		/// <summary>
		/// Updates the rich text file whem the FilePath property changes.
		/// </summary>
		private static void OnFileChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			RichTextFile rtf = d as RichTextFile;
			if (rtf == null)
				return;

			// A missing path, or a null one, leaves the current text unchanged rather than
			// clearing it.
			if (File.Exists(rtf.FilePath))
			{
				// Shared read-write access lets the file be loaded while another program still
				// holds it open.
				using (FileStream fs = new FileStream(rtf.FilePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
				{
					// Selecting everything first makes the load replace the whole document instead
					// of inserting at the caret.
					rtf.SelectAll();
					rtf.Selection.Load(fs, DataFormats.Rtf);
				}
			}
		}
	}
}
