using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Jalvifen.Constants
{
    /// <summary>
    /// Source names for angular optics, kept as plain strings so they can be stored and compared.
    /// </summary>
    public static class AngularOpticsNames
    {
        /// <summary>
        /// The value equals the name; changing it breaks matches against values already saved.
        /// </summary>
        public const string Meltazo = "Meltazo";

        /// <summary>
        /// Stands for "Hewlett Packard".
        /// </summary>
        public const string HP = "HP";
    }
}
