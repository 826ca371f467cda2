#region using

using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Input;
using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;
using Meltazo.Calibration.Valrevia.Infrastructure.EventHandlers;

#endregion

namespace Meltazo.Calibration.Valrevia.Infrastructure.Interfaces
{
    /// <summary>
    /// This interface can be used to provide a view that gives the user access
    /// to any test that we can throw at it.
    /// </summary>
    public interface ITestsBrowser : ICloseableView, INotifyPropertyChanged
    {
        /// <summary>
        /// Raised when the user cancels browsing.
        /// </summary>
        event EventHandler CancelEvent;
        /// <summary>
        /// Raised to load the selected test.
        /// </summary>
        event EventHandler<LoadTestEventArgs> LoadTestEvent;
        /// <summary>
        /// Raised to add tests to the compare view.
        /// </summary>
        event EventHandler<LoadInCompareViewEventArgs> AddInCompareViewEvent;

        /// <summary>
        /// Id of the single test that is selected.
        /// </summary>
        Guid SelectedTestId { get; set; }
        /// <summary>
        /// Bindable view of the tests that can be browsed.
        /// </summary>
        ICollectionView Tests { get; set; }
        /// <summary>
        /// Non-generic list, as WPF multi-selection supplies it.
        /// </summary>
        IList SelectedTests { get; set; }

        /// <summary>
        /// Bound command for cancelling.
        /// </summary>
        ICommand CancelCommand { get; }

        /// <summary>
        /// Bound command for loading; CanLoadTest decides whether it is enabled.
        /// </summary>
        ICommand LoadTestCommand { get; }

        /// <summary>
        /// Repository the tests are read from.
        /// </summary>
        ITestRepository TestRepository { get; }

        /// <summary>
        /// True when a test can be loaded from the current selection.
        /// </summary>
        bool CanLoadTest();
    }
}
