/*
 * Code-behind for the progress view; the constructor only calls InitializeComponent to load the
 * XAML, so the layout and bindings live in that markup.
 */
using System.CodeDom.Compiler;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Ink;
using System.Windows.Threading;

namespace CustomMBA.Views
{
  /// <summary>
  /// Interaction logic for ProgressWindow.xaml
  /// </summary>
  public partial class ProgressWindow : UserControl
  {
    #region Constructor

    public ProgressWindow()
    {
      InitializeComponent();
    }
    #endregion
  }
}
