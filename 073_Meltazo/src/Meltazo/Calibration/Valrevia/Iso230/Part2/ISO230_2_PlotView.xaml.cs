using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using Microsoft.Practices.Prism.Regions;

namespace Meltazo.Calibration.Valrevia.Iso230.Part2
{
    [ViewSortHint("05")]
    public partial class ISO230_2_PlotView : UserControl, IView, IDisposable
    {
        /// <summary>
        /// Clear out the bindings and get off of the control so it can actually
        /// be collected.
        /// </summary>
        public void Dispose()
        {
            // Bindings are cleared before the DataContext is dropped, so none re-evaluate against
            // a null context.
            BindingOperations.ClearAllBindings(this);
            this.DataContext = null;
        }

        public ISO230_2_PlotView()
        {
            // The view's content and its named parts only exist after InitializeComponent has run.
            InitializeComponent();
        }
    }
}
