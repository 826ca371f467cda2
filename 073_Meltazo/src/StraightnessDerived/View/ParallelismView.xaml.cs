/*
 * A WPF user control built from XAML, exposed through IView, that releases its bindings and data
 * context when disposed.
 */
namespace StraightnessDerived.View
{
	using System;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Data;
    using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

    /// <summary>Interaction logic for ParallelismView.xaml</summary>
	public partial class ParallelismView : UserControl, IDisposable, IView
	{

		public void Dispose()
		{
			// Bindings are removed before the context is nulled, so the view model no longer
			// drives this control.
			BindingOperations.ClearAllBindings(this);
			this.DataContext = null;
		}

		public ParallelismView()
		{
			this.InitializeComponent();
		}
		object IView.DataContext { get => DataContext; set => DataContext = value; }
    }
}
