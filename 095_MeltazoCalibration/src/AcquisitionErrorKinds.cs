using System;

namespace Meltazo.Calibration
{
    namespace Acquisition
    {
        /// <summary>
        /// Indicates the kind of acquisition data error.
        /// </summary>
        [Flags]
        public enum AcquisitionErrorKinds
        {
            /// <summary>
            /// There is no error.
            /// </summary>
            None = 0x0000,
            /// <summary>
            /// The instrument reported an unspecified error type.
            /// </summary>
            Unspecified = 0x1,
            /// <summary>
            /// The instrument has detected a communication error.
            /// </summary>
            CommunicationsError = 0x2,
            /// <summary>
            /// Data loss occurred during transmission.
            /// </summary>
            DataLoss = 0x4,
            /// <summary>
            /// The instrument detected insufficient laser beam intensity 
            /// at the detector.
            /// </summary>
            BeamLoss = 0x8,
            /// <summary>
            /// The instrument detected that the specified velocity targets
            /// were exceeded.
            /// </summary>
            Overspeed = 0x10,
            /// <summary>
            /// The instrument detected that the stability of the instrument
            /// is unreliable.
            /// </summary>
            Unstable = 0x20,
            /// <summary>
            /// The instrument detected an overflow condition.
            /// </summary>
            Overflow = 0x40,
            /// <summary>
            /// The instrument has detected double trigger.
            /// </summary>
            DoubleTrigger = 0x80
        }
    }
}
