using System.Linq;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using Microsoft.Practices.Unity.Utility;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Services
{
    /// <summary>
    /// Shows, replaces and removes views in named Prism regions, creating views from the Unity
    /// container by their registered names. The region manager is resolved once when the service is
    /// constructed and used by all instance methods. Views are added under their view name, so
    /// AddViewToRegion and the Load methods keep at most one view per name in a region.
    /// </summary>
    public class NavigationService
    {
        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="NavigationService"/> class.
        /// </summary>
        /// <param name="container">The unity container.</param>
        public NavigationService(IUnityContainer container)
        {
            Guard.ArgumentNotNull(container, "container");
            // The region manager must already be registered in the container, otherwise
            // construction fails.
            m_regionManager = container.Resolve<IRegionManager>();
            m_container = container;
        }

        #endregion
        #region Fields

        private readonly IUnityContainer m_container;
        private readonly IRegionManager m_regionManager;
        #endregion

        #region Public Methods
        /// <summary>
        /// Loads the last view in region.
        /// </summary>
        /// <param name="region">The region.</param>
        public static void LoadLastViewInRegion(IRegion region)
        {
            // Activates the last view in the region's collection; an empty region is left
            // unchanged.
            if (region.Views.Any())
            {
                var lastView = region.Views.LastOrDefault();
                region.Activate(lastView);
            }
        }

        /// <summary>
        /// This method is called to activate the view.
        /// </summary>
        public void ActivateView(string viewName, string regionName)
        {
            // The region must exist; a view not found by that name is silently ignored.
            var region = m_regionManager.Regions[regionName];
            var activeView = region.GetView(viewName);
            if (activeView != null)
            { 
                    region.Activate(activeView);
            }
        }
        public void AddViewToRegion(string viewName, string regionName, IView view)
        {
            // Get the region
            var region = m_regionManager.Regions[regionName];

            var activeView = region.GetView(viewName);
            // Remove existing view first if any
            if (activeView != null) 
            {
                // Removing first lets the same name be added again; Prism rejects a second view
                // under a name already present in the region.
                region.Remove(activeView);
            }
             
            region.Add(view, viewName);
            region.Activate(view);
        }

        public void ClearViews(params string[] regions)
        {
            foreach (var region in regions)
            {
                if (m_regionManager.Regions.ContainsRegionWithName(region))
                {
                    // ToList takes a copy so views can be removed while iterating; names with no
                    // registered region are skipped.
                    foreach (var v in m_regionManager.Regions[region].Views.ToList())
                    {
                        m_regionManager.Regions[region].Remove(v);
                    }
                }
            }
        }

        public void LoadView(string viewName, string regionName)
        {
            // Resolves the IView registered under viewName, so each view name needs a named
            // registration in the container.
            var view = m_container.Resolve<IView>(viewName);
            AddViewToRegion(viewName, regionName, view);
        }

        public void LoadViewWithViewModel(string viewName, object viewModel, string regionName)
        {
            var view = m_container.Resolve<IView>(viewName);
            // The DataContext is set before the view enters the region, so the view already has
            // its view model when it is activated.
            view.DataContext = viewModel;
            AddViewToRegion(viewName, regionName, view);
        }

        public void RemoveLastView(string regionName)
        {
            var region = m_regionManager.Regions[regionName];
            if (region.Views.Any())
            {
                // Only removes the last view; unlike LoadLastViewInRegion it does not activate
                // another view afterwards.
                var lastView = region.Views.LastOrDefault();
                region.Remove(lastView);
            }
        }
        #endregion
    }
}
