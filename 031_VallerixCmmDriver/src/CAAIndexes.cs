namespace Vallerix.Cmm.Driver
{
    /// <summary>
    /// Element positions in the CAA tool offset array of the controller.
    /// </summary>
    public enum EPCUAxis
    {
        ePCU_COORD_X = 0,
        ePCU_COORD_Y = 1,
        ePCU_COORD_Z = 2
    }

    /// <summary>
    /// Element positions in the CAA temperature array of the controller.
    /// </summary>
    public enum EPCUTemperature
    {
        ePCUTemp_X = 0,
        ePCUTemp_Y = 1,
        ePCUTemp_Z = 2,
        ePCUTemp_Part = 3
    }

    /// <summary>
    /// Element positions in the CAA expansion coefficient array of the controller.
    /// </summary>
    public enum EPCUXPanCoeff
    {
        eXpanCoeff_X = 0,
        eXpanCoeff_Y = 1,
        eXpanCoeff_Z = 2,
        eXpanCoeff_Part = 3
    }
}
