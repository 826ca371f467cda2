namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard
{
    /// <summary>
    /// The laser the measuring pages read: which device is active, the API XD laser object and the
    /// reading direction.
    /// </summary>
    public static class CAALaserSetup
    {
        public static LASER_DEVICE ActiveLaserDevice = LASER_DEVICE.Undefined;

        public static API_XDLaser ApiXDLaser;

        /// <summary>Reverses the sign of the laser reading of the active laser.</summary>
        public static bool IsReverse
        {
            get { return ApiXDLaser != null && ApiXDLaser.IsReverse; }
            set { if (ApiXDLaser != null) ApiXDLaser.IsReverse = value; }
        }

        public static void ClearErrors()
        {
            if (ApiXDLaser != null && ApiXDLaser.IsConnected)
                ApiXDLaser.ClearErrors();
        }

        /// <summary>Zeroes the laser at the current position, which is the axis position homeOffset.</summary>
        public static void SyncLaser(double homeOffset)
        {
            if (ApiXDLaser == null || !ApiXDLaser.IsConnected)
                return;
            ApiXDLaser.Datum();
            ApiXDLaser.LaserReadingOffset = homeOffset;
        }

        public static void TryAutoRecoverOnError()
        {
            if (ApiXDLaser != null)
                ApiXDLaser.TryAutoRecoverOnError(ApiXDLaser.XD_Status);
        }
    }
}
