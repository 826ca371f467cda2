namespace Meltazo.Calibration.Jalvifen.Views.XM60
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Threading;
    using System.Threading.Tasks;
    using Meltazo.Calibration.Jalvifen.Models.XM60;

    /// <summary>
    /// Specifies axes to confirm
    /// </summary>
    [Flags]
    public enum ConfirmationAxis : int
    {
        /// <summary>
        /// No axis
        /// </summary>
        None = 0,

        /// <summary>
        /// The x axis
        /// </summary>
        X = 0x1,

        /// <summary>
        /// The y axis
        /// </summary>
        Y = 0x2,

        /// <summary>
        /// The z axis
        /// </summary>
        Z = 0x4
    }

    /// <summary>
    /// Indicates the state the detection process is in.
    /// </summary>
    public enum SignDetectionState
    {
        /// <summary>
        /// Detection has not yet been initiated.
        /// </summary>
        NotRun,

        /// <summary>
        /// Detection has been processed.
        /// </summary>
        Complete,

        /// <summary>
        /// Process has been interrupted.
        /// </summary>
        Skipped
    }

    /// <summary>
    /// Describes the structure of the View Model for the sign detection process.
    /// </summary>
    public interface IDisplaySignDetectionProgressViewModel
    {
        /// <summary>
        /// Initialize the infrastructure.
        /// </summary>
        void Initialize();

        /// <summary>
        /// Requests the axis move.
        /// </summary>
        /// <param name="axis">The axis.</param>
        /// <param name="direction">The direction.</param>
        void RequestAxisMove(String axis, DirectionSense direction);

        /// <summary>
        /// Requests the axis rewind.
        /// </summary>
        /// <param name="axis">The axis.</param>
        /// <param name="direction">The direction.</param>
        void RequestAxisRewind(String axis, DirectionSense direction);

        /// <summary>
        /// Confirms the X m60 orientation.
        /// </summary>
        /// <param name="toConfirm">To confirm axis.</param>
        /// <param name="orientationRecord">The orientation record.</param>
        /// <param name="token">The cancellation token</param>
        /// <returns>Task returning result of user response.</returns>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "1", Justification = "The parameter cannot be null")]
        Task<OrientationRecord> ConfirmXM60Orientation(ConfirmationAxis toConfirm, OrientationRecord orientationRecord, CancellationToken token);

        /// <summary>
        /// Confirms the axis under test change.
        /// </summary>
        /// <param name="detectedAxis">The axis under test.</param>
        /// <param name="selectedAxis">The axis selected by the user.</param>
        /// <returns>The desired outcome after user response.</returns>
        bool ConfirmAxisUnderTestChange(String detectedAxis, String selectedAxis);

        /// <summary>
        /// Notifies the View that the process is complete.
        /// </summary>
        void NotifyComplete();
    }
}
