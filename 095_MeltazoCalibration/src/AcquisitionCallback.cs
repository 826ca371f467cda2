namespace Meltazo.Calibration
{
    namespace Acquisition
    {
        /// <summary>
        /// Represents the method that will handle the trigger capture notification.
        /// </summary>
        public delegate void AcquisitionCallback(AcquisitionNotification state);
    }
}
