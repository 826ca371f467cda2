using System;
using System.Collections.Generic;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.Valrevia.Model.Machine;
using Meltazo.Calibration.Sensors;

namespace Meltazo.Calibration.Valrevia.Model.Interface
{
    /// <summary>
    /// Provides methods that are used to perform a calibration, record the resulting data and summarise the test.
    /// </summary>
    /// <remarks>
    /// <para>The <see cref="LaserTest"/> class requires a machine/sensor with the <see cref="T:Meltazo.Calibration.Sensors.IMachine"/> interface. Each port implements the <see cref="T:Meltazo.Calibration.Sensors.IMachine"/> interface to connect to physical hardware and drive the machine through the calibration and retrieve the data.</para>
    /// <para>The unit of measurements, resolution and the default unit service to use for measurement all come from the machine.</para>
    /// </remarks>
    public interface ITestDocument: ICloneable, IIdentifyable
    {
        /// <summary>
        /// Gets the names of the axis moved in the last test.
        /// </summary>
        MachineAxes AxesUnderTest { get; }

        /// <summary>
        /// Channels are keyed by channel key. ChannelValidator looks them up here and then searches
        /// the log under each channel's Name.
        /// </summary>
        IDictionary<string, ChannelInfo> Channels { get; }
        IDictionary<string, string> Comments { get; }
        /// <summary>
        /// This indicates whether Result holds recorded data.
        /// </summary>
        bool ContainsTestResult { get; }
        DateTime Date { get; }

        ITestMethod Method { get; }
        string Name { get; }
        ITestResult Result { get; }
        SoftwareRecord SoftwareRecord { get; }
        IList<string> Tags { get; }
        IList<string> SystemTags { get; }

        /// <summary>
        /// This recalculates the values that are derived from the stored test data.
        /// </summary>
        void UpdateDerivedInfo();
    }
}
