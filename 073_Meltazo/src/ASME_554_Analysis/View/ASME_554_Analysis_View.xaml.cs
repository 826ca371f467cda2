/*
 * Code-behind for a WPF user control that loads its XAML layout when constructed and exposes its
 * data context through IView, so a caller can attach a view model without knowing the concrete
 * view type.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;

using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

namespace ASME_554_Analysis.View
{
    /// <summary>
    /// Interaction logic for ASME_554_Analysis_View.xaml
    /// </summary>
    public partial class ASME_554_Analysis_View : UserControl, IDisposable, IView
    {
        public void Dispose()
        {
            // Removes bindings set on this control's own properties (not its children's), then
            // drops the data context so the view no longer holds its view model.
            BindingOperations.ClearAllBindings(this);
            this.DataContext = null;
        }

        public ASME_554_Analysis_View()
        {
            InitializeComponent();
        }

        #region IView Members

        /// <summary>
        /// Explicit implementation forwards to the inherited DataContext, so a value set through
        /// IView is the one the XAML bindings inherit.
        /// </summary>
        object IView.DataContext { get => this.DataContext; set => this.DataContext = value; }

        #endregion
    }
}
