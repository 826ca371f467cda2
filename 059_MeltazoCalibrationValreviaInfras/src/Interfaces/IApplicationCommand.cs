#region using

using System;

#endregion

namespace Meltazo.Calibration.Valrevia.Infrastructure.Interfaces
{
    /// <summary>
    /// Provides the general functions that a simple command can have
    /// </summary>
    public interface IApplicationCommand
    {
        #region Properties

        /// <summary>
        /// Gets the unique id for the command
        /// </summary>
        Guid Id { get; }

        /// <summary>
        /// Gets the icon for the command
        /// </summary>
        string Icon { get; }

        /// <summary>
        /// Gets the command name
        /// </summary>
        string Name { get; }

        #endregion

        #region Methods

        /// <summary>
        /// The actual command
        /// </summary>
        /// <param name="args">Any arguments the command might require</param>
        void Invoke(IPluginArguments args);

        #endregion
    }
}
