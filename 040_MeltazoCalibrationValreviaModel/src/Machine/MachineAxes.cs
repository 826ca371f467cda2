/*
 * Groups a list of machine axes with the machine they belong to and names the group after its
 * first axis. Cloning gives the copy its own machine and axis objects by cloning each one.
 */
using System;
using System.Collections.Generic;
using Meltazo.Calibration.Valrevia.Model.Interface;

namespace Meltazo.Calibration.Valrevia.Model.Machine
{
    public class MachineAxes : ICloneable
    {
        public MachineAxes() {
            Axes = new List<IMachineAxis>();
        }

        public IList<IMachineAxis> Axes { get; set; }

        public IMachineInfo Machine { get; set; }

        /// <summary>
        /// Name
        /// </summary>
        public string Name {
            get {
                // Returns an empty string when Axes is null or holds no axes.
                string name = "";
                if ( Axes != null && Axes.Count > 0 )
                    name = Axes[0].Name;
                return name;
            }
        }
        #region ICloneable Members
        public object Clone() {
            MachineAxes copy = MemberwiseClone() as MachineAxes;
            IMachineInfo machine = null;
            // The copy always gets a new list, so a null Axes on the original becomes an empty
            // list on the clone.
            IList<IMachineAxis> axes = new List<IMachineAxis>();
            if ( this.Machine != null )
                machine = this.Machine.Clone() as IMachineInfo;
            if ( Axes != null ) {
                foreach ( var item in Axes ) {
                    axes.Add( item.Clone() as IMachineAxis );
                }
            }
            copy.Machine = machine;
            copy.Axes = axes;
            return copy;
        }
        #endregion
    }
}
