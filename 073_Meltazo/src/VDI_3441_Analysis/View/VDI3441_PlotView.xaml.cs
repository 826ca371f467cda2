/*
 * A WPF user control, ordered in its Prism region by the "100" sort hint, built from XAML and
 * reached through IView; Dispose clears its bindings and data context.
 */
namespace VDI_3441_Analysis.View
{
    using System;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Data;
    using Microsoft.Practices.Prism.Regions;
	using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

    [ViewSortHint("100")]
	public partial class VDI3441_PlotView : UserControl, IDisposable, IView
	{
		public void Dispose()
		{
			// Clears the bindings before the context is nulled, so nothing bound keeps this
			// control tied to its view model.
			BindingOperations.ClearAllBindings(this);
			this.DataContext = null;
		}

		public VDI3441_PlotView()
		{
			this.InitializeComponent();
		}

		object IView.DataContext { get => DataContext; set => DataContext = value; }
	}
}
