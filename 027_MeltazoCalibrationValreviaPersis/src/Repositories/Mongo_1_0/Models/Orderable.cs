namespace Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.Models {
    using System.Diagnostics.CodeAnalysis;
    using Microsoft.Practices.Unity.Utility;

    /// <summary>
    /// Represents an item that can be ordered.
    /// </summary>
    [SuppressMessage("StyleCop.CSharp.MaintainabilityRules", "SA1402:FileMayOnlyContainASingleClass")]
    public abstract class Orderable {
        #region Properties

        /// <summary>
        /// Gets or sets the order.
        /// </summary>
        public int Order { get; set; }

        #endregion
   }
}
