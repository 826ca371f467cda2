/*
 * An identifiable, cloneable axis with a name, a kind and a numeric definition.
 */
using System;
using System.Collections.Generic;

namespace Meltazo.Calibration.Valrevia.Model.Interface
{
    public interface IMachineAxis : IIdentifyable, ICloneable
    {
        IList<double> Definition { get; }
        string Kind { get; }
        string Name { get; }
    }
}
