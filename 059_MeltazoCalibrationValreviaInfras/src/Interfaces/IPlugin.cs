#region using

using System;

#endregion

namespace Meltazo.Calibration.Valrevia.Infrastructure.Interfaces
{
    /// <summary>
    /// Provides the general lifetime and in/out of a user interface item
    /// that can be plugged into a group/collection of other plugins with
    /// similar roles.
    /// </summary>
    public interface IPlugin
    {
        #region Events

        /// <summary>
        /// Raised when the plugin closes, so the host can release it.
        /// </summary>
        event EventHandler PluginClosedEvent;

        #endregion

        #region Properties

        /// <summary>
        /// Gets the icon that we can use when representing the view with an interface container/holder
        /// </summary>
        string Icon { get; }

        /// <summary>
        /// Gets the name and description that we can use when representing the view with an interface container/holder
        /// </summary>
        string Description { get; }

        /// <summary>
        /// Gets the unique id for the view
        /// </summary>
        Guid Id { get; }

        /// <summary>
        /// Gets the name that we can use when representing the view with an interface container/holder
        /// </summary>
        string Name { get; }

        #endregion

        #region Methods

        /// <summary>
        /// Pass any arguments and run the stuff we want to run
        /// </summary>
        /// <param name="args"></param>
        void Invoke(IPluginArguments args);

        /// <summary>
        /// Any loading / preprocessing that we need
        /// </summary>
        void Load();

        /// <summary>
        /// Cleanup
        /// </summary>
        void Unload();

        #endregion
    }
}
