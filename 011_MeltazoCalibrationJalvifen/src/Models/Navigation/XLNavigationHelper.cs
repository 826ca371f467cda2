/*
 * Specialises BaseNavigationHelper for XL tests, passing every dependency straight to the base
 * constructor and overriding only CheckAlignment.
 */
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using Meltazo.Calibration.Jalvifen.Views.Commands;

namespace Meltazo.Calibration.Jalvifen.Models.Navigation
{
    public class XLNavigationHelper : BaseNavigationHelper
    {
        /// <summary>
        /// All four dependencies go to the base class unchanged; this class keeps no state of its
        /// own.
        /// </summary>
        public XLNavigationHelper(IUnityContainer container, IRegionManager regionManager,
            IEventAggregator eventAggregator, CanNavigateToCaptureCommand canNavigateToCapture)
            : base(container, regionManager, eventAggregator, canNavigateToCapture)
        {
        }

        internal override bool CheckAlignment()
        {
            // This will always return false, there is no XL Alignment page
            return false;
        }
    }
}
