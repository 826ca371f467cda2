/*
 * Describes one machine axis with an id, a kind, a name and a list of numbers that define it.
 * Cloning gives the copy its own definition list.
 */
using System;
using System.Collections.Generic;
using Meltazo.Calibration.Valrevia.Model.Interface;

namespace Meltazo.Calibration.Valrevia.Model.Machine
{
    public class MachineAxis : IMachineAxis
    {
        #region IMachineAxis Members

        public IList<double> Definition { get; set; }

        public Guid Id { get; set; }

        public string Kind { get; set; }

        public string Name { get; set; }

        #endregion

        #region ICloneable Members

        public object Clone() {
            MachineAxis copy = MemberwiseClone() as MachineAxis;
            IList<double> definition = null;
            // A null definition stays null on the clone. Otherwise the numbers go into a new list,
            // so edits to one axis's definition do not show in the other.
            if ( Definition != null ) {
                definition = new List<double>();
                foreach ( var item in Definition ) {
                    definition.Add( item );
                }
            }
            copy.Definition = definition;
            return copy;
        }

        #endregion
    }
}
