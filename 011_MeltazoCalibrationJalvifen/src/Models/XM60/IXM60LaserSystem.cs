using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;
using System.Diagnostics.CodeAnalysis;
using System.Windows.Media.Media3D;
using Meltazo.Calibration.Devices.XM;
using Meltazo.Calibration.Jalvifen.Api;
using Meltazo.Calibration.Laser;

namespace Meltazo.Calibration.Jalvifen.Models.XM60
{
    public interface IXM60LaserSystem : ILaserSystem
    {
        #region RawData

        /// <summary>
        /// Gets the launch status.
        /// </summary>
        LaunchStatus LaunchStatus { get; }

        /// <summary>
        /// Gets the most recently reported z distance.
        /// </summary>
        double Tz { get; }

        /// <summary>
        /// Gets the most recently reported pitch.
        /// </summary>
        double Rx { get; }

        /// <summary>
        /// Gets the most recently reported yaw.
        /// </summary>
        double Ry { get; }

        /// <summary>
        /// Gets the status of the receiver.
        /// </summary>
        ReceiverStatus ReceiverStatus { get; }

        /// <summary>
        /// Gets the most recently reported straightness.
        /// </summary>
        double Tx { get; }

        /// <summary>
        /// Gets the most recently reported straightness.
        /// </summary>
        double Ty { get; }

        /// <summary>
        /// Gets the most recently reported roll.
        /// </summary>
        double Rz { get; }

        #endregion

        /// <summary>
        /// Gets the most recently reported z distance.
        /// </summary>
        double Distance { get; }

        /// <summary>
        /// Gets the light intensity.
        /// </summary>
        /// <value>
        /// The intensity.
        /// </value>
        double Intensity { get; }

        /// <summary>
        /// Gets a value indicating whether the XM60 feeds are aligned or not.
        /// </summary>
        /// <value>
        ///   <c>true</c> if aligned; otherwise, <c>false</c>.
        /// </value>
        bool Aligned { get; }

        /// <summary>
        /// Gets a value indicating whether the launch and receiver are synchronized.
        /// </summary>
        /// <value>
        /// <c>true</c> if synchronized; otherwise, <c>false</c>.
        /// </value>
        bool IsSynchronized { get; }

        /// <summary>
        /// Gets a value indicating whether this instance is rolltuning.
        /// </summary>
        /// <value>
        ///   <c>true</c> if this instance is rolltuning; otherwise, <c>false</c>.
        /// </value>
        bool IsRollTuning { get; }

        /// <summary>
        /// Gets the battery level of the device.
        /// </summary>
        /// <value>
        /// The battery level.
        /// </value>
        /// <remarks>
        /// Range between 0 and 1.
        /// 0 is flat and 1 is full.
        /// </remarks>
        double BatteryChargeRemaining { get; }

        /// <summary>
        /// Gets or sets straightness x component.
        /// </summary>
        double StraightnessX { get; }

        /// <summary>
        /// Gets or sets straightness y component.
        /// </summary>
        double StraightnessY { get; }

        /// <summary>
        /// Gets the roll.
        /// </summary>
        double Roll { get; }

        /// <summary>
        /// Gets the absolute calculated pitch.
        /// It is the calculated overall value of pitch, independent of the reciever rotation orientation.
        /// </summary>
        double AbsolutePitch { get; }

        /// <summary>
        /// Gets the absolute calculated yaw.
        /// It is the calculated overall value of yaw, independent of the reciever rotation orientation..
        /// </summary>
        double AbsoluteYaw { get; }

        /// <summary>
        /// A trigger has been requested, but has not been achived.
        /// </summary>
        Task<XM60Reading> TriggerAsync(double target, TriggerSettings settings);

        /// <summary>
        /// Used within G#R to set the traggers target distance.
        /// </summary>
        Task<XM60Reading> TriggerAsync(double target, TriggerSettings settings, CancellationToken token, System.IProgress<double> progress);

        ///<summary>
        ///  Used within D#P to trigger on the next reading that come through
        ///</summary> 
        Task<XM60Reading> TriggerOnNextReadingAsync(CancellationToken token);

        /// <summary>
        /// Begins a Rolltuning process that instructs XM60 to go through the rolltuning process.
        /// </summary>
        /// <param name="token">Used to cancel the operation.</param>
        Task PerformRollTuning(CancellationToken token);

        /// <summary>
        /// Restores the roll tuning parameters to the default state given at the time of last calibration.
        /// </summary>
        void RestoreDefaultRollTuningParameters();

        /// <summary>
        /// Used to determine if the instrument has moved in respect to the home position by comparing the change in X, Y, Z values.
        /// Uses the task based asynchronous pattern with cancellation
        /// </summary>
        /// <param name="home">This point is used as the measurement base.</param> 
        /// <param name="threshold">The amount of movement requied</param>
        /// <param name="token">Used to cancel the operation.</param>  
        /// <returns>An awaitable Task</returns>
        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures")]
        Task<IList<XM60Reading>> DetectMovementAsync(Point3D home, double threshold, CancellationToken token);

        /// <summary>
        /// Used to determine if the calibration has been disturbed by motion.
        /// Uses the task based asynchronous pattern with cancellation
        /// </summary>
        /// <param name="home">This point is used as the measurement base.</param> 
        /// <param name="threshold">The amount of movement required to be considered a departure.</param>
        /// <param name="direction">Movement along the axis indicated by this direction will be returned.</param>
        /// <param name="token">Used to cancel the operation.</param>  
        /// <returns>An awaitable Task</returns>
        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures")]
        Task<IList<XM60Reading>> WaitForRewindAsync(Point3D home, double threshold, Vector3D direction, CancellationToken token);

        /// <summary>
        /// Gets or sets current orientation record.
        /// This value will be used for custom rolltuning procedure described in MKS-839.
        /// </summary>
        OrientationRecord OrientationRecord { get; set; }

        /// <summary>
        /// Indicates whether the calculation to return the ambient light gradient has begun.
        /// </summary>
        bool IsMonitoringAmbientLight { get; }

        /// <summary>
        /// Color value level of the XM-60 receiver temperature.
        /// </summary>
        /// <value>
        /// Unit is Celsius. 
        /// </value>
        double ReceiverTemperature { get; }

        /// <summary>
        /// Color value level of the XM-60 laser temperature.
        /// </summary>
        /// <value>
        /// Unit is Celsius. 
        /// </value>
        double LaunchTemperature { get; }

        /// <summary>
        /// Calculate the ambient light level using values of light sensors from the next 5 seconds of data.
        /// </summary>
        /// <param name="token">Token to cancel the triggering task.</param>
        Task MonitorAmbientLight(CancellationToken token);

        /// <summary>
        /// Calculate the ambient light level using values of light sensors from the next 5 seconds of data.
        /// </summary>
        /// <returns> Gradient value</returns>
        double CalculateAmbientLightLevel();
    }
}
