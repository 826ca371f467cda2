using System.Windows.Controls;
using Microsoft.Practices.Prism.Regions;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using System.Windows.Input;

namespace Meltazo.Calibration.Valrevia.Presentation.UI.Views
{
    ///<summary>
    /// This contains UI code and is the view for the navigation boxes at the bottom of the SR Review screen
    ///</summary>
    [System.Diagnostics.CodeAnalysis.SuppressMessage("StyleCop.CSharp.MaintainabilityRules", "SA1402:FileMayOnlyContainASingleClass", Justification = "Template classes are both required in the same file")]
    [ViewSortHint("06")]
    public partial class ReviewNavigationControl : UserControl, IView
    {
        public ReviewNavigationControl()
        {
            InitializeComponent();
        }

        /// <summary>
        /// The preview event is used so this scroll viewer gets the wheel before inner controls can
        /// handle it.
        /// </summary>
        private void ScrollViewer_PreviewMouseWheel_1(object sender, MouseWheelEventArgs e)
        {
            ScrollViewer scv = (ScrollViewer)sender;
            // Delta is subtracted so that rolling the wheel forward moves the content up. Marking
            // the event handled stops the outer controls from scrolling a second time.
            scv.ScrollToVerticalOffset(scv.VerticalOffset - e.Delta);
            e.Handled = true;
        }
    }
}
