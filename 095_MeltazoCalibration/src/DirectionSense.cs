namespace Meltazo.Calibration
{
    namespace Instrumentation
    {
        /// <summary>
        /// Specifies the direction sense.
        /// </summary>
        public enum DirectionSense
        {
            /// <summary>
            /// Direction sense for movement away from the source.
            /// </summary>
            Forward = 0,
            /// <summary>
            /// Direction sense for return movement toward the source.
            /// </summary>
            Reverse = 1
        }
    }
}
