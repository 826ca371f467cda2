namespace Meltazo.Calibration.Analysis.Iso10360
{
    /// <summary>
    /// OUT at ORG position.
    /// </summary>
    public struct OutPosition
    {
        /// <summary>
        /// Origin target position.
        /// </summary>
        public int OriginTargetPosition;

        /// <summary>
        /// Each field defaults to zero in a new or default-constructed struct, so zero cannot mark
        /// an unset position.
        /// </summary>
        public int OutAtTargetPosition;

        public int TargetPosition;
    }
}
