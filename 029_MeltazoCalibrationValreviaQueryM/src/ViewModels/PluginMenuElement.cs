namespace Meltazo.Calibration.Valrevia.QueryModule.ViewModels
{
    using System.Windows.Input;
    using Microsoft.Practices.Prism.Commands;
    using Microsoft.Practices.Unity;
    using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

    /// <summary>
    /// A menu item which references a plugin.
    /// </summary>
    public class PluginMenuElement
    {
        /// <summary>
        /// The plugin referenced by this menu item.
        /// </summary>
        private readonly IPlugin m_plugin;

        /// <summary>
        /// Initializes a new instance of the PluginMenuElement class.
        /// </summary>
        /// <param name="plugin">The plugin referenced by this menu item.</param>
        /// <param name="arguments">The arguments to pass to the plugin.</param>
        public PluginMenuElement(IPlugin plugin, IPluginArguments arguments)
        {
            // Only the plugin is checked; a null arguments object is passed to Invoke as it is.
            Microsoft.Practices.Unity.Utility.Guard.ArgumentNotNull(plugin, "plugin");
            m_plugin = plugin;
            this.Invoke = new DelegateCommand(() =>
                {
                    // Load runs before every Invoke, so each menu click loads the plugin again
                    // before starting it.
                    m_plugin.Load();
                    m_plugin.Invoke(arguments);
                });
        }

        /// <summary>
        /// Gets or sets the command to invoke when the item is selected.
        /// </summary>
        public ICommand Invoke { get; set; }

        /// <summary>
        /// Gets a reference to the plugin this class stores.
        /// </summary>
        public IPlugin Plugin
        {
            get { return m_plugin; }
        }
    }
}
