namespace Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.Models {
    using System.Collections.Generic;


    /// <summary>
    /// Represents a definition for a machine.
    /// </summary>
    public class MachineDefinition : Identifiable {
        #region Constructors

        /// <summary>
        /// Initializes a new instance of <see cref="MachineDefinition"/> class.
        /// </summary>
        public MachineDefinition() {
            // The list is created here and has no public setter, so Axes is never null for a
            // constructed instance.
            Axes = new List<AxisDefinition>();
        }
        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the machine name.
        /// </summary>
        public string MachineName { get; set; }

        /// <summary>
        /// Gets or sets the machine serial number.
        /// </summary>
        public string SerialNumber { get; set; }

        /// <summary>
        /// Gets the axes.
        /// </summary>
        public IList<AxisDefinition> Axes { get; private set; }
        #endregion
   }
}
