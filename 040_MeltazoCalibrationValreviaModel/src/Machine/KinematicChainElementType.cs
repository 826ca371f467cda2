namespace Meltazo.Calibration.Valrevia.Model.Machine
{
    /// <summary>
    /// Defines a kinematic chain element
    /// </summary>
    public enum KinematicChainElementType
    {
        /// <summary>
        /// These mark the position of an element in the kinematic chain, from the machine through
        /// intermediate elements to the tool.
        /// </summary>
        Machine,
        Intermediate,
        Tool,
    }
}
