/*
 * Describes a machine by name and serial number, together with its axes. The axis list is created
 * in the constructor and can only be modified in place, never replaced.
 */
using Meltazo.Calibration.Jalvifen.Properties;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;




namespace Meltazo.Calibration.Jalvifen.Models
{
    public class MachineDefinition : Identifiable
    {
        public MachineDefinition()
        {
            this.Axes = new List<AxisDefinition>();
        }

        public string MachineName
        {
            get;
            set;
        }

        public string SerialNumber
        {
            get;
            set;
        }

        public IList<AxisDefinition> Axes
        {
            get; private set;
        }
    }
}
