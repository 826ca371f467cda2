/*
 * Code-behind for the test conditions view. Dispose clears this control's bindings and nulls the
 * DataContext that its child elements inherit.
 */
using System;
using System.Windows.Controls;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

namespace EvvaRel.View
{
    /// <summary>
    /// Interaction logic for TestConditionsView.xaml
    /// </summary>
    public partial class TestConditionsView : UserControl, IDisposable, IView
    {

        public void Dispose()
        {
            System.Windows.Data.BindingOperations.ClearAllBindings(this);
            this.DataContext = null;
        }   

        public TestConditionsView()
        {
            InitializeComponent();
        }
    }
}
