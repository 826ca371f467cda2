/*
 * A progress window that closes itself when its ProgressViewModel reports a change to
 * RequestViewClose while that flag is true. Assigning ViewModel subscribes the window to the
 * model's PropertyChanged. Dispose clears the bindings, drops the DataContext and closes the
 * window.
 */
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Data;
using Meltazo.Calibration.Valrevia.Infrastructure.EventHandlers;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

namespace Meltazo.Calibration.Valrevia.Presentation.UI.Views
{
    /// <summary>
    /// Interaction logic for ChromelessModalDialog.xaml
    /// </summary>
    public partial class ChromelessModalDialog : Window, IDisposable, IProgressWindow
    {
        #region Members

        /// <summary>
        /// Backing field for ViewModel; it stays null until the setter runs.
        /// </summary>
        private ProgressViewModel m_vm;

        #endregion

        #region Public methods

        public ChromelessModalDialog()
        {
            this.InitializeComponent();
        }

        /// <summary>
        /// The progress model; the dialog closes when the model requests it.
        /// </summary>
        public ProgressViewModel ViewModel
        {
            get
            {
                return this.m_vm;
            }
            set
            {
                // The handler is attached on every assignment, and a null value throws when it is
                // attached.
                this.m_vm = value;
                this.m_vm.PropertyChanged += new PropertyChangedEventHandler(this.m_vm_PropertyChanged);
            }
        }

        #endregion

        #region IDisposable

        public void Dispose()
        {
            // Bindings are cleared and DataContext is set to null before Close, so the window is
            // detached from its model first.
            BindingOperations.ClearAllBindings(this);
            this.DataContext = null;
            this.Close();
        }

        #endregion

        #region Private methods

        private void m_vm_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Both the property name and the flag are checked, so a change that sets
            // RequestViewClose to false leaves the window open.
            if (e.PropertyName.Equals("RequestViewClose") && this.m_vm.RequestViewClose)
            {
                this.Close();
            }
        }

        #endregion
    }
}
