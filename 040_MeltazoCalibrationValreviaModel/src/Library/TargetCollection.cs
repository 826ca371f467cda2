/*
 * A mutable list of targets that remembers the unit they were created in and can present them
 * converted to another chosen unit. Units starts equal to that primary unit. PrimaryQuantity
 * always shows the stored targets, while Quantity converts them once Units has been set to a
 * different unit object.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.Model.Library
{
    public class TargetCollection : IList<Target>
    {
        private IUnit m_primaryUnit;
        private List<Target> m_targets;

        public TargetCollection( IUnit primaryUnit, IEnumerable<Target> targets ) {
            m_primaryUnit = primaryUnit;
            Units = primaryUnit;
            // The List constructor copies the targets into a new list, so later changes to the
            // source sequence do not affect this collection, and a null source throws.
            m_targets = new List<Target>( targets );
        }

        public int Count { get { return m_targets.Count; } }

        public bool IsReadOnly { get { return false; } }

        public IEnumerable<Target> PrimaryQuantity {
            get {
                // Returns a read-only view over the live list, so later adds and removals show
                // through it.
                return m_targets.AsReadOnly();
            }
        }

        public IEnumerable<Target> Quantity {
            get {
                // This is a reference comparison of the two unit objects, so an equivalent but
                // distinct unit object takes the conversion path.
                if ( Units == m_primaryUnit ) {
                    return this.PrimaryQuantity;
                }
                List<Target> list = new List<Target>();
                foreach ( Target t in m_targets ) {
                    Measurement temp = new Measurement( t.NominalPosition.Quantity, t.NominalPosition.Unit );
                    Measurement cvtPosition = temp.ToUnit( Units );
                    // Each converted target is built without a resolution and keeps its approach
                    // direction; the stored targets are left unchanged.
                    Target newTarget = new Target( cvtPosition.Quantity, Units, t.ApproachDirection );
                    list.Add( newTarget );
                }
                return list.AsReadOnly();
            }
        }

        public IUnit Units { get; set; }

        public Target this[ int index ] {
            get {
                // Only indexes that are too large get this ArgumentException. A negative index
                // reaches the list, which throws ArgumentOutOfRangeException.
                if ( index >= m_targets.Count ) {
                    throw new ArgumentException( "Index is out of bounds, number of targets is less than index." );
                }
                return m_targets[ index ];
            }
            set {
                m_targets[ index ] = value;
            }
        }

        public void Add( Target item ) {
            m_targets.Add( item );
        }

        public void Clear() {
            m_targets.Clear();
        }

        public bool Contains( Target item ) {
            // Lookup uses Target equality, so a target matches when its direction and numeric
            // quantity agree, whatever its unit.
            return m_targets.Contains( item );
        }

        public void CopyTo( Target[] array, int arrayIndex ) {
            m_targets.CopyTo( array, arrayIndex );
        }

        public IEnumerator<Target> GetEnumerator() {
            return m_targets.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator() {
            return m_targets.GetEnumerator();
        }

        public int IndexOf( Target item ) {
            return m_targets.IndexOf( item );
        }

        public void Insert( int index, Target item ) {
            m_targets.Insert( index, item );
        }

        public bool Remove( Target item ) {
            return m_targets.Remove( item );
        }

        public void RemoveAt( int index ) {
            m_targets.RemoveAt( index );
        }
    }
}
