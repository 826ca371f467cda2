namespace Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.Models {
    using System.Collections.Generic;


    /// <summary>
    /// Represents an axis definition.
    /// </summary>
    public class AxisDefinition {
        #region Constructors
        /// <summary>
        /// Initializes a new instance of <see cref="AxisDefinition" />.
        /// </summary>
        public AxisDefinition() {
            // The list is created here and has no public setter, so TestMethods is never null for
            // a constructed instance.
            TestMethods = new List<TestMethod>();
        }
        #endregion
        #region Properties

        /// <summary>
        /// Gets or sets the axis name.
        /// </summary>
        public string AxisName { get; set; }

        /// <summary>
        /// Gets or sets the material expansion coefficient.
        /// </summary>
        public double MaterialExpansionCoefficient { get; set; }

        /// <summary>
        /// Gets or sets the resolution of the axis.
        /// </summary>
        public double Resolution { get; set; }

        /// <summary>
        /// Gets the test methods.
        /// </summary>
        public IList<TestMethod> TestMethods { get; private set; }
        #endregion
    }
}
