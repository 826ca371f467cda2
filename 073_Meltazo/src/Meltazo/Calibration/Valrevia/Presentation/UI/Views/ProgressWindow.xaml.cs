/*
 * User control that shows one line of status text and hands out its own dispatcher, so code on
 * other threads can update it. Setting Status marshals the write onto the UI thread, and Dispose
 * detaches bindings and the data context.
 */
using System;
using System.Windows.Controls;
using System.Windows.Data;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

namespace Meltazo.Calibration.Valrevia.Presentation.UI.Views
{
    public partial class ProgressWindow : UserControl, IProgressView, IView, IDisposable
    {
        public ProgressWindow()
        {
            this.InitializeComponent();
        }

        public System.Windows.Threading.Dispatcher DispatcherObject
        {
            get
            {
                return this.Dispatcher;
            }
        }
        
        public string Status
        {
            get
            {
                return this.textBlock1.Text;
            }
            set
            {
                // Invoke is synchronous, so the setter blocks until the UI thread has applied the
                // text; the getter does no marshalling and must run on the UI thread.
                this.Dispatcher.Invoke(new Action(delegate { this.textBlock1.Text = value; }));
            }
        }

        /// <summary>
        /// Clears the bindings and the data context.
        /// </summary>
        public void Dispose()
        {
            BindingOperations.ClearAllBindings(this);
            DataContext = null;
        }
    }
}
