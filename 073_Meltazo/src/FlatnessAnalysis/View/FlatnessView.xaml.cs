/*
 * Container view that hosts a Windows Forms control inside a WPF WinFormsHost and exposes a list
 * of child view names. Once loaded, it switches its window to software rendering.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using System.Collections.Generic;
using System.Windows.Interop;

namespace FlatnessAnalysis.View
{
    /// <summary>
    /// Interaction logic for FlatnessView.xaml
    /// </summary>
    public partial class FlatnessView : UserControl, IViewContainer, IView
    {
        private IList<string> m_childViews;

        public FlatnessView()
        {
            InitializeComponent();

            m_childViews = new List<string>();
        }

        private void UserControl_Loaded(object sender, System.Windows.RoutedEventArgs e)
        {
            // The HwndTarget belongs to the whole window, so this turns off hardware rendering for
            // every element in that window, not just this control.
            HwndTarget hwndTarget = PresentationSource.FromVisual(this).CompositionTarget as HwndTarget;
            if (hwndTarget != null)
            {
                hwndTarget.RenderMode = RenderMode.SoftwareOnly;
            }
        }

        /// <summary>
        /// Returns the same list created in the constructor, so callers read and change it
        /// directly.
        /// </summary>
        public IList<string> ChildViewNames
        {
            get
            {
                return m_childViews;
            }
        }

        /// <summary>
        /// Only a view that is a Windows Forms UserControl gets hosted, and it replaces any earlier
        /// child. Any other view is ignored, and the name list is left unchanged.
        /// </summary>
        public void AddView(IView ctrl, string tabName)
        {
            if (ctrl as System.Windows.Forms.UserControl != null)
            {
                WinFormsHost.Child = ctrl as System.Windows.Forms.UserControl;
            }
        }
    }
}
