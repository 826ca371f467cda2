/*
 * Code-behind for the error compensation configuration view. Dispose clears this control's own
 * bindings, then nulls the DataContext that its child elements inherit.
 */
using System;
using System.Windows.Controls;

namespace ErrorCompensation.View
{
    /// <summary>
    /// Interaction logic for ErrorCompensation_ConfigurationView.xaml
    /// </summary>
    public partial class ErrorCompensation_ConfigurationView : UserControl, IDisposable
    {

        public void Dispose()
        {
            System.Windows.Data.BindingOperations.ClearAllBindings(this);
            this.DataContext = null;
        }   

        public ErrorCompensation_ConfigurationView()
        {
            InitializeComponent();


            
        }
    }
}
