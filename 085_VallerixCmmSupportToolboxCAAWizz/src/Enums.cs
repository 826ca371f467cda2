namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard
{
    /// <summary>
    /// Enumerator that lists available laser interferometer devices.
    /// </summary>
    public enum LASER_DEVICE
    {
        /// <summary>
        /// Unknown laser device.
        /// </summary>
        Undefined,
        /// <summary>
        /// XL80 with DX10.
        /// </summary>
        Meltazo_ML10_XL80,
        /// <summary>
        /// Siemens laser.
        /// </summary>
        API_XD_Laser,
    }

    /// <summary>
    /// Generic result code with only two states.
    /// </summary>
    public enum LASER_INTERFEROMETER_RETURN_CODE
    {
        OK,
        ERROR
    }
}
