namespace Meltazo.Calibration.Jalvifen.Constants
{
    /// <summary>
    /// Collection of constants to represent data capture states. These are
    /// used to provide guidance to the user, and to control interfaces.
    /// </summary>
    public static class DataCaptureStates
    {
        /// <summary>
        /// Ready too begin a test.
        /// </summary>
        public const string TestIdle = "TestStates_TestIdle";

        /// <summary>
        /// Test has started
        /// </summary>
        public const string TestStarted = "TestStates_TestStarted";

        /// <summary>
        /// Calibrating laser to target before data collection begins
        /// </summary>
        public const string Calibration = "TestStates_Calibration";

        /// <summary>
        /// All of the tests have been completed
        /// </summary>
        public const string TestCompleted = "TestStates_TestCompleted";

        /// <summary>
        /// Test execution failed
        /// </summary>
        public const string TestFailed = "TestStates_TestFailed";

        /// <summary>
        /// Test is being aborted
        /// </summary>
        public const string TestAborted = "TestStates_TestAborted";

        /// <summary>
        /// A trigger has been requested, but has not been achived.
        /// </summary>
        public const string Triggering = "TestStates_Triggering";

        /// <summary>
        /// Awaiting an overrun from the target to complete the capture.
        /// </summary>
        public const string AwaitingOverrun = "TestStates_AwaitingOverrun";

        /// <summary>
        /// The system is moving to a target in preperation for triggering.
        /// </summary>
        public const string MovingToTarget = "TestStates_MovingToTarget";

        /// <summary>
        /// The system is detecting the sign convention of the axis.
        /// </summary>
        public const string DetectingSignConvention = "TestStates_DetectingSignConvention";
    }
}
