using System.Linq;
using Meltazo.Calibration.Tamhini.Model;

namespace CartoModule
{
    /// <summary>
    /// The model for the T4 template.
    /// </summary>
    public class TemplateModel
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="TemplateModel"/> class.
        /// </summary>
        /// <param name="method">The method.</param>
        public TemplateModel(PartProgramInput method)
        {
            this.Method = method;
        }

        /// <summary>
        /// Gets the method.
        /// </summary>
        /// <value>The method.</value>
        public PartProgramInput Method { get; private set; }

        /// <summary>
        /// Computes the increment sign to appropriately move again the target position by the required overrun amount.
        /// </summary>
        /// <returns>The increment sign required.</returns>
        public double ComputeSign()
        {
            // With zero or one target there is no direction to infer, so the sign falls back to 1.
            if (Method.TargetPositions.Count > 1)
            {
                // Only the first and last targets are compared, so a list such as 0, 50, 10 counts
                // as ascending and gets +1.
                if (Method.TargetPositions.First() > Method.TargetPositions.Last())
                {
                    // A descending list such as 100 down to 0 gives -1, so the approach point
                    // target - sign * overrun lies above each target, e.g. 100 - (-1 * 5) = 105.
                    return -1;
                }
            }

            return 1;
        }

        /// <summary>
        /// Gets a value indicating whether run loops are required.
        /// </summary>
        /// <value>A value indicating whether run loops are required.</value>
        public bool AreRunLoopsRequired
        {
            get
            {
                // A single run needs no loop, so no runs/index variables or labels are emitted.
                return Method.NumberOfRuns > 1;
            }
        }

        /// <summary>
        /// Gets a value indicating whether the target unit is in MM.
        /// </summary>
        /// <value><c>true</c> if the target unit is in MM; otherwise, <c>false</c>.</value>
        public bool IsTargetUnitInMM
        {
            get
            {
                // The comparison is exact and case-sensitive; any other value, including null,
                // selects inches.
                if (Method.PartProgramUnit == "millimetres")
                {
                    return true;
                }

                return false;
            }
        }
    }
}
