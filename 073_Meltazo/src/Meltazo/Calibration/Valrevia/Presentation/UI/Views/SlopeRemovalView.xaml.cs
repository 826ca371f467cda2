using System.Windows.Controls;
using Microsoft.Practices.Prism.Regions;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

namespace Meltazo.Calibration.Valrevia.Presentation.UI.Views
{
    ///<summary>
    /// This contains UI code and it is the view for the slope removal Ui
    ///</summary>
    [System.Diagnostics.CodeAnalysis.SuppressMessage("StyleCop.CSharp.MaintainabilityRules", "SA1402:FileMayOnlyContainASingleClass", Justification = "Template classes are both required in the same file")]
    public partial class SlopeRemovalView : UserControl, IView
    {
        /// <summary>
        /// Slope removal view. It implements IView, and its layout and bindings are defined in the
        /// XAML.
        /// </summary>
        public SlopeRemovalView()
        {
            InitializeComponent();
        }
    }
}
