using System;

namespace Meltazo.Calibration
{
    namespace Acquisition
    {
        /// <summary>
        /// Indicates the result of the acquisition.
        /// </summary>
        public enum AcquisitionNotification
        {
            /// <summary>
            /// The trigger has been invoked.
            /// </summary>
            Triggered,
            /// <summary>
            /// The reading count has been updated.
            /// </summary>
            Progress,
            /// <summary>
            /// The reading has been canceled.
            /// </summary>
            Canceled,
            /// <summary>
            /// The reading has been completed.
            /// </summary>
            Completed,
            /// <summary>
            /// The reading has been started.
            /// </summary>
            Started,
            /// <summary>
            /// The trigger has been invoked and pre-trigger data has been captured.
            /// </summary>
            PreTriggerCaptured,
        }
    }
}
