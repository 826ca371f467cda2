namespace Meltazo.Calibration
{
    namespace Instrumentation
    {
        /// <summary>
        /// Enumerator that identifies a measurement kind.
        /// </summary>
        public enum MeasurementKind
        {
            /// <summary>
            /// Linear measurement.
            /// </summary>
            Linear = 0,
            /// <summary>
            /// Angular measurement.
            /// </summary>
            Angular = 1,
            /// <summary>
            /// Straightness measurement.
            /// </summary>
            Straightness = 2,
        }
    }
}
