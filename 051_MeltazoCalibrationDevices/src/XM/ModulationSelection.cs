namespace Meltazo.Calibration.Devices.XM
{
    public enum ModulationSelection
    {
        /// <summary>
        /// Has the same numbering as DiodeSelection for Diode1 and Diode2.
        /// </summary>
        Off = 0,
        Diode1 = 1,
        Diode2 = 2,

        // The capture program's name for the setting it uses with alignment; sent as no diode
        // modulation.
        SawTooth = Off,
    }
}
