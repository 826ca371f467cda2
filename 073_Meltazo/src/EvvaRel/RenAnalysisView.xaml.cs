/*
 * A WPF user control, ordered in its Prism region by the "05" sort hint, that builds its XAML
 * content on construction, is reached through IView, and on Dispose clears its bindings and drops
 * its data context.
 */
namespace EvvaRel
{
    using System;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Data;
    using Microsoft.Practices.Prism.Regions;
    using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
    using System.Collections.Generic;


    /// <summary>
    /// Interaction logic for RenAnalysisView.xaml
    /// </summary>
    [ViewSortHint("05")]
    public partial class RenAnalysisView : UserControl, IDisposable, IView
    {
        private IList<string> m_viewNames;

        public void Dispose()
        {
            // Clearing every binding on this control first means nothing bound is still updating
            // when DataContext becomes null.
            BindingOperations.ClearAllBindings(this);
            this.DataContext = null;
        }

        public RenAnalysisView()
        {
            this.InitializeComponent();
            this.m_viewNames = new List<string>();
        }

        object IView.DataContext { get => DataContext; set => DataContext = value; }
    }
}
