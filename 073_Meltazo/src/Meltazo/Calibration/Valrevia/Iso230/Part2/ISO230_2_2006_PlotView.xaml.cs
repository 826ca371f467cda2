/*
 * Hosts the ISO 230-2 2006 plot as a Prism view that can drop its bindings when disposed. It also
 * adds a Refresh extension that lets a caller flush pending rendering on an element's dispatcher.
 */
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using Microsoft.Practices.Prism.Regions;

namespace Meltazo.Calibration.Valrevia.Iso230.Part2
{
    [ViewSortHint("05")]
    public partial class ISO230_2_2006_PlotView : UserControl, IView, IDisposable
    {
        /// <summary>
        /// Clear out the bindings and get off of the control so it can actually
        /// be collected.
        /// </summary>
        public void Dispose()
        {
            BindingOperations.ClearAllBindings(this);
            this.DataContext = null;
        }

        public ISO230_2_2006_PlotView()
        {
            InitializeComponent();
        }
    }

    public static class ExtensionMethods
    {
        private static Action EmptyDelegate = delegate() { };

        public static void Refresh(this UIElement uiElement)
        {
            // Invoke is synchronous, so queued dispatcher work at Render priority or higher runs
            // before the empty delegate, and the call returns only after that work.
            uiElement.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Render, EmptyDelegate);
        }
    }
}
