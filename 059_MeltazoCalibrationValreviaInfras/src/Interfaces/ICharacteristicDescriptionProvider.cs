namespace Meltazo.Calibration.Valrevia.Infrastructure.Interfaces
{
    using Meltazo.Calibration.Valrevia.Model.Library;
    using System;

    /// <summary>
    /// Define a description object for a target characteristic of a test
    /// </summary>
    public interface ICharacteristicDescriptionProvider
    {
        /// <summary>
        /// The name of the analysis method...
        /// </summary>
        string AnalysisName { get; }

        /// <summary>
        /// Name of the axis the characteristic belongs to.
        /// </summary>
        string AxisName{ get;}

        /// <summary>
        /// Name of the characteristic.
        /// </summary>
        string CharName { get; }

        /// <summary>
        /// Name of the machine under test.
        /// </summary>
        string MachineName { get; }

        /// <summary>
        /// The date that the test was performed.
        /// </summary>
        DateTime TestDate { set; }

        /// <summary>
        /// Formatted form of the date set through TestDate. The setter is the only way in, since
        /// TestDate cannot be read back.
        /// </summary>
        string TestDateString { get; }

        /// <summary>
        /// The equipment used in the test.
        /// </summary>
        EquipmentItem TestEquipment { get; }
    }
}
