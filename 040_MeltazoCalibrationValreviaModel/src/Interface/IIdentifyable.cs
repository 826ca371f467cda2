/*
 * Gives an object a Guid identity that can be set.
 */
using System;

namespace Meltazo.Calibration.Valrevia.Model.Interface
{
    public interface IIdentifyable
    {
        Guid Id { get; set; }
    }
}
