/*
 * Code-behind for the error compensation view, which is an IView and IDisposable. The constructor
 * only loads the XAML. Dispose clears the bindings on this control and then sets its DataContext
 * to null, so inherited bindings below it lose their source.
 */
using System;

using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;

using Microsoft.Practices.Unity;
using Meltazo.Calibration.Valrevia.Presentation.UI.Controls;
//using ErrorCompensation.UI;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;


//using Meltazo.Calibration.Valrevia.Infrastructure.Library.Interact;

//using Valrevia.ComponentModel.Labelling;


namespace ErrorCompensation
{
    /// <summary>
    /// Interaction logic for ErrorCompView.xaml
    /// </summary>
    public partial class ErrorCompView : UserControl, IDisposable, IView
    {

        public void Dispose()
        {
            System.Windows.Data.BindingOperations.ClearAllBindings(this);
            this.DataContext = null;
        }   

        public ErrorCompView()
        {
            InitializeComponent();
        }
    }
 
}
