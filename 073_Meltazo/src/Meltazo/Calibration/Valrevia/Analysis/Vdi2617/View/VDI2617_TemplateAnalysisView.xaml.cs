/*
 * Code-behind for a VDI 2617 plot view that follows the dispose pattern. The public Dispose
 * forwards to Dispose(true) and suppresses finalization, and that call releases the bindings and
 * the DataContext.
 */
using System;
using System.Windows.Controls;

using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

namespace Meltazo.Calibration.Valrevia.Analysis.Vdi2617.View
{
    /// <summary>
    /// Interaction logic for VDI2617_PlotView.xaml
    /// </summary>
    public partial class VDI2617_PlotView : UserControl, IDisposable, IView
    {

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }


        /// <summary>
        /// Work happens only when disposing is true; a false call does nothing. Bindings are
        /// cleared before the DataContext is nulled.
        /// </summary>
        private void Dispose(bool disposing)
        {
            if (disposing)
            {
                System.Windows.Data.BindingOperations.ClearAllBindings(this);

                // Check to see if Dispose has already been called.
                if (null != this.DataContext)
                {                    
                    this.DataContext = null;
                }
            }
        }
        

        public VDI2617_PlotView()
        {
            InitializeComponent();


            
        }


        #region IView Members

        #endregion
    }
}
