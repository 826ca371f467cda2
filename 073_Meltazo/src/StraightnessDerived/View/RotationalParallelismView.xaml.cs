/*
 * A WPF user control built from XAML and reached through IView. Dispose cuts it off from its view
 * model by clearing bindings and data context.
 */
namespace StraightnessDerived.View
{
   using System;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Data;
    using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

    /// <summary>Interaction logic for RotationalParallelismView.xaml</summary>
	public partial class RotationalParallelismView : UserControl, IDisposable, IView
	{
		public void Dispose()
		{
			// Clearing all bindings first leaves nothing bound when DataContext is set to null on
			// the next line.
			BindingOperations.ClearAllBindings(this);
			this.DataContext = null;
		}

		public RotationalParallelismView()
		{
			this.InitializeComponent();
		}
		object IView.DataContext { get => DataContext; set => DataContext = value; }
    }
}
