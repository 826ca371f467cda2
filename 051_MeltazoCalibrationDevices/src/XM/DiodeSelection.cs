namespace Meltazo.Calibration.Devices.XM
{
    public enum DiodeSelection
    {
        /// <summary>
        /// Normal (0) and Off (3) sit on either side of the two single-diode values.
        /// </summary>
        Normal = 0,
        Diode1 = 1,
        Diode2 = 2,
        Off = 3,

        // The names the capture program uses for the same selections.
        Alignment = Normal,
        Xt1 = Diode1,
        Xt2 = Diode2,
        TestShoot = Off
    }
}
