/*
 * Describes a machine with its identity, descriptive text fields, tags and list of axes, and finds
 * axes by id or by name. Cloning gives the copy its own axis objects and tag list, while the other
 * fields are copied as they are.
 */
using System;
using System.Collections.Generic;
using Meltazo.Calibration.Valrevia.Model.Interface;

namespace Meltazo.Calibration.Valrevia.Model.Machine
{
    public class MachineInfo : IMachineInfo
    {
        public MachineInfo( string name, string serialNumber, string location ) {
            Name = name;
            SerialNumber = serialNumber;
            Location = location;
            // Id is set to Guid.Empty here and Tags is left null; the Guid constructor leaves Tags
            // null too.
            Id = Guid.Empty;
            Axes = new List<IMachineAxis>();
        }
        public MachineInfo( Guid id ) {
            Id = id;
            Axes = new List<IMachineAxis>();
        }

        /// <summary>
        /// Leaves Axes and Tags null, so GetAxis throws until Axes is assigned.
        /// </summary>
        public MachineInfo() {
        }
        #region IMachineInfo Members

        public IList<IMachineAxis> Axes { get; set; }

        public bool CanSetName { get; set; }

        public string Controller { get; set; }

        public string Description { get; set; }

        public string IconId { get; set; }

        public Guid Id { get; set; }

        public string Uri { get; set; }

        public string ImagePath { get; set; }

        public DateTime LastTested { get; set; }

        public string Location { get; set; }

        public string MachineType { get; set; }

        public string Manufacturer { get; set; }

        public string Model { get; set; }

        public string Name { get; set; }

        public int NumberOfSpindles { get; set; }

        public string SerialNumber { get; set; }

        public IList<string> Tags { get; set; }

        #endregion

        #region ICloneable Members

        public object Clone() {
            MachineInfo copy = MemberwiseClone() as MachineInfo;
            IList<IMachineAxis> axes = null;
            IList<string> tags = null;
            // Null lists stay null on the clone. Otherwise each axis is cloned and each tag is
            // copied into a new list, so edits to the clone's lists do not reach the original.
            if ( Axes != null ) {
                axes = new List<IMachineAxis>();
                foreach ( var item in Axes ) {
                    axes.Add( item.Clone() as IMachineAxis );
                }
            }
            if ( Tags != null ) {
                tags = new List<string>();
                foreach ( var item in Tags ) {
                    tags.Add( item );
                }
            }

            copy.Axes = axes;
            copy.Tags = tags;
            return copy;
        }
        #endregion

        #region IMachineInfo Members
        public IMachineAxis GetAxis( Guid guid ) {
            // A null Axes throws a plain Exception, and a missing axis throws
            // InvalidOperationException. Null entries in the list are skipped, and the first axis
            // with a matching id is returned.
            if ( Axes == null ) {
                throw new Exception( "The axes are empty" );
            }
            foreach ( var axis in Axes ) {
                if ( axis != null && axis.Id == guid ) {
                    return axis;
                }
            }
            throw new InvalidOperationException( "The given Axis is not present in the machine" );
        }
        public IMachineAxis GetAxis( string name ) {
            if ( Axes == null ) {
                throw new Exception( "The axes are empty" );
            }
            foreach ( var axis in Axes ) {
                // Names compare ordinally and case-sensitively, and the first match is returned,
                // so when names repeat, the later axes are never found by name.
                if ( axis != null && axis.Name == name ) {
                    return axis;
                }
            }
            throw new InvalidOperationException( "The given Axis is not present in the machine" );
        }
        #endregion
    }
}
