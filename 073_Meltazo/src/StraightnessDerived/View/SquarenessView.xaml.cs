/*
 * A WPF user control built from XAML and exposed through IView, which on Dispose clears its
 * bindings and then its data context.
 */
namespace StraightnessDerived.View
{
   using System;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Data;
    using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

    /// <summary>Interaction logic for SquarenessView.xaml</summary>
	public partial class SquarenessView : UserControl,IDisposable, IView
	{

		public void Dispose()
		{
			// Drops every binding set on this control before the context is released, so none
			// remains attached to the view model.
			BindingOperations.ClearAllBindings(this);
			this.DataContext = null;
		}

		public SquarenessView()
		{
			InitializeComponent();
		}
		object IView.DataContext { get => DataContext; set => DataContext = value; }
    }
}
