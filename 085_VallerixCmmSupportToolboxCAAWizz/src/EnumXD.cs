namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard
{
    /// <summary>
    /// Enumerator that lists Siemens laser status codes.
    /// </summary>
    public enum XD_LASER_STATUS
    {
        /// <summary>
        /// No special state. The laser behaves normally.
        /// </summary>
        LASER_NORMAL = 0,
        /// <summary>
        /// The laser is warming up.
        /// </summary>
        WARM_UP = 1,
        /// <summary>
        /// The laser path has an error.
        /// </summary>
        PATH_ERROR = 2,
        /// <summary>
        /// The laser is running too fast.
        /// </summary>
        OVER_SPEED = 3,
        /// <summary>
        /// The laser communication is erroneous.
        /// </summary>
        WIRELESS_COMUNICATION_ERROR = 4,
        /// <summary>
        /// The status of the laser is unknown.
        /// </summary>
        UNKNOWN_LASERSTATUS = 5
    }

    /// <summary>
    /// Enumerator that lists Siemens laser types.
    /// </summary>
    public enum XD_LASER_TYPE
    {
        /// <summary>
        /// Siemens T6D laser.
        /// </summary>
        T6D = 0,
        /// <summary>
        /// Siemens T5D laser.
        /// </summary>
        T5D = 1,
        /// <summary>
        /// Siemens T3D laser.
        /// </summary>
        T3D = 2,
        /// <summary>
        /// Siemens T1D laser.
        /// </summary>
        T1D = 3
    }
}
