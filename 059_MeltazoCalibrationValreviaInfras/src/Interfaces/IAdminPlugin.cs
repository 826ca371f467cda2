namespace Meltazo.Calibration.Valrevia.Infrastructure.Interfaces
{
    /// <summary>
    /// Plugin component that is only invoked after authentication
    /// as an admin user (Submenu items)
    /// </summary>
    public interface IAdminPlugin : IPlugin
    {
        /// <summary>
        /// True when the plugin must not start until admin mode has been entered.
        /// </summary>
        bool RequiresAdminModeForStartup { get; }
    }
}
