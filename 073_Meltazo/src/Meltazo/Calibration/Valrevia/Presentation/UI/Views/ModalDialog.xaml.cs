using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Data;
using Meltazo.Calibration.Valrevia.Infrastructure.EventHandlers;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

namespace Meltazo.Calibration.Valrevia.Presentation.UI.Views
{
    /// <summary>
    /// Interaction logic for ModalDialog.xaml
    /// </summary>
    public partial class ModalDialog : Window, IDisposable, IProgressWindow
    {
        private ProgressViewModel m_vm;

        public ModalDialog()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Get and set the view model.  The close event of the progress view is driven here also.
        /// </summary>
        public ProgressViewModel ViewModel
        {
            get
            {
                return m_vm;
            }
            set
            {
                m_vm = value;
                // A handler is added each time the setter runs and is never removed. Setting a
                // view model twice subscribes twice, and a null value throws here.
                m_vm.PropertyChanged += new PropertyChangedEventHandler(m_vm_PropertyChanged);
            }
        }

        /// <summary>
        /// Clears the bindings and data context and closes the window.
        /// </summary>
        public void Dispose()
        {
            // Bindings are cleared before closing so the view model no longer holds this window
            // through its bindings.
            BindingOperations.ClearAllBindings(this);
            DataContext = null;
            Close();
        }

        void m_vm_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // The window closes only when RequestViewClose changes and the view model reports it
            // as true. Other property changes are ignored.
            if (e.PropertyName.Equals("RequestViewClose") && m_vm.RequestViewClose)
            {
                Close();
            }
        }
    }
}
