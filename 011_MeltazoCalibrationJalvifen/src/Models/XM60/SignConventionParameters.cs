using System.Windows.Media.Media3D;

namespace Meltazo.Calibration.Jalvifen.Models.XM60
{
    /// <summary>
    /// Defines the plus and minus direction along each machine axis of the positive and negative vectors
    /// of the XM60 body.
    /// Positive vectors are defined looking directly down the XM60 body, where the front faces away from the user.
    /// </summary>
    public class SignConventionParameters
    {
        /// <summary>
        /// Pairs a machine axis direction with the matching XM60 body direction.
        /// </summary>
        public Vector3D MachineAxis { get; set; }
        public Vector3D XM60Axis { get; set; }

        public override string ToString()
        {
            return "Machine: " + MachineAxis.ToString() + " - XM60: " + XM60Axis.ToString();
        }
    }
}
