namespace Meltazo.Calibration.Valrevia.LorveVik.Interface
{
    using System;

    /// <summary>ScaleNames.</summary>
    public sealed class ScaleNames
    {
        #region Public Constants

        /// <summary>Angular error.</summary>
        public const String AngularError = "AngularError";

        /// <summary>Angular target.</summary>
        public const String AngularTarget = "AngularTarget";

        /// <summary>Error.</summary>
        public const String Error = "Error";

        /// <summary>Linear alignment.</summary>
        public const String LinearAlignment = "LinearAlignment";

        /// <summary>Target.</summary>
        public const String Target = "Target";

        /// <summary>Target time.</summary>
        public const String TargetTime = "TargetTime";
        #endregion

        #region Constructors

        /// <summary>Prevents a default instance of the <see cref="ScaleNames" /> class from being created.</summary>
        private ScaleNames()
        {
        }
        #endregion
    }
}
