using System.Windows.Media.Media3D;
using System.Collections.Generic;

namespace Meltazo.Calibration.Jalvifen.Models.XM60
{
    /// <summary>
    /// A container for an XM60 axis sign test. 
    /// </summary>
    internal class XM60AxisSignResult
    {
        /// <summary>
        /// Creates a new instance of an XM60 axis sign result class.
        /// </summary>
        public XM60AxisSignResult()
        {
            // Lists are made here with private setters, so they are never null.
            OutwardReadings = new List<XM60Reading>();
            ReturnReadings = new List<XM60Reading>();
            // A new result counts as skipped until a test fills it in.
            IsSkipped = true;
        }

        /// <summary>
        /// The derived machine direction.
        /// </summary>
        public DirectionSense MachineDirection { get; set; }
        /// <summary>
        /// Whether the test was skipped or not
        /// </summary>
        public bool IsSkipped { get; set; }
        /// <summary>
        /// The readings outward.
        /// </summary>
        public List<XM60Reading> OutwardReadings { get; private set; }
        /// <summary>
        /// The readings backwards.
        /// </summary>
        public List<XM60Reading> ReturnReadings { get; private set; }
        
        /// <summary>
        /// The direction of travel of the machine.
        /// </summary>
        public Vector3D ActualDirection { get; set; }
    }
}
