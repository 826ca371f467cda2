/*
 * Describes a machine under calibration: its identity, descriptive text, type, controller, spindle
 * count, tags and axes. Axes can be looked up either by Guid or by name through the two GetAxis
 * overloads.
 */
using System;
using System.Collections.Generic;

namespace Meltazo.Calibration.Valrevia.Model.Interface
{
    public interface IMachineInfo : IIdentifyable, ICloneable
    {
        IList<IMachineAxis> Axes { get; }
        string Controller { get; }
        string Description { get; set; }
        string IconId { get; set; }
        DateTime LastTested { get; set; }
        string Location { get; set; }
        string MachineType { get; }
        string Manufacturer { get; set; }
        string Model { get; set; }
        string Name { get; set; }
        int NumberOfSpindles { get; }
        string SerialNumber { get; set; }
        IList<string> Tags { get; set; }

        /// <summary>
        /// Resolve an axis from Axes by its Id or by its Name respectively.
        /// </summary>
        IMachineAxis GetAxis(Guid guid);
        IMachineAxis GetAxis(string name);
    }
}
