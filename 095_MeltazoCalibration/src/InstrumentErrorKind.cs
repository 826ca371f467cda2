namespace Meltazo.Calibration
{
    namespace Instrumentation
    {
        /// <summary>
        /// InstrumentErrorKind describes the kind of condition described by an InstrumentError
        /// </summary>
        public enum InstrumentErrorKind
        {
            /// <summary>
            /// Normal instrument operation
            /// </summary>
            None = 0,
            /// <summary>
            /// Instrument not ready for normal operation
            /// </summary>
            NotReady = 1,
            /// <summary>
            /// Normal instrument operation but check indicated conditions
            /// </summary>
            Warning = 2,
            /// <summary>
            /// abnormal instrument operation
            /// </summary>
            Error = 3,
            /// <summary>
            /// data transfer failure
            /// </summary>
            DataLoss = 4,
            /// <summary>
            /// invalid data
            /// </summary>
            BadData = -3,
        }
    }
}
