namespace Meltazo.Calibration.Valrevia.QueryModule.ViewModels
{
    using System;
    using System.Collections.ObjectModel;
    using System.Linq;
    using Infrastructure.Interfaces;
    using Infrastructure.Services;
    using Microsoft.Practices.Prism.Commands;
    using Microsoft.Practices.Prism.Mvvm;
    using Microsoft.Practices.Prism.PubSubEvents;
    using Microsoft.Practices.Unity;

    /// <summary>
    /// View model for the landing page.
    /// </summary>
    public class LandingPageViewModel : BindableBase
    {
        /// <summary>
        /// The aggregate event publishing service.
        /// </summary>
        private readonly IEventAggregator m_eventAggregator;

        /// <summary>
        /// A service for localising text.
        /// </summary>
        private readonly IStringService m_stringService;

        /// <summary>
        /// Initializes a new instance of the <see cref="LandingPageViewModel" /> class.
        /// </summary>
        /// <param name="container">The IOC container.</param>
        public LandingPageViewModel(IUnityContainer container)
        {
            Microsoft.Practices.Unity.Utility.Guard.ArgumentNotNull(container, "container");

            // Every IPlugin registered in the container becomes a menu entry, in the order
            // ResolveAll returns them; with no plugins the menu is empty.
            var plugins = container.ResolveAll<IPlugin>();
            m_eventAggregator = container.Resolve<IEventAggregator>();
            m_stringService = container.Resolve<IStringService>();

            // One arguments instance is shared by every menu element, so all plugins started from
            // the landing page receive the same object.
            var arguments = container.Resolve<IPluginArguments>();
            var pluginMenuElements = plugins.Select(plugin => new PluginMenuElement(plugin, arguments)).ToList();
            this.Elements = new ObservableCollection<PluginMenuElement>(pluginMenuElements);
            this.OpenTestBrowserCommand = new DelegateCommand(this.HandleOpenTestBrowser);
        }

        /// <summary>
        /// The external event to subscribe to.
        /// </summary>
        public event EventHandler OpenTestBrowser = (c, e) => { };

        /// <summary>
        /// Gets or sets the items to show buttons for.
        /// </summary>
        public ObservableCollection<PluginMenuElement> Elements { get; set; }

        /// <summary>
        /// Gets the command for opening the test browser from the landing page.
        /// </summary>
        public DelegateCommand OpenTestBrowserCommand { get; private set; }

        /// <summary>
        /// Handles the open test browser command.
        /// </summary>
        private void HandleOpenTestBrowser()
        {
            // The landing page does not open the browser itself; a subscriber to OpenTestBrowser
            // has to do it.
            this.OpenTestBrowser(this, EventArgs.Empty);
        }
    }
}
