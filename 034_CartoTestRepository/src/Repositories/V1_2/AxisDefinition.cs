/*
 * Maps one row of the AxisDefinitions table to an object that LINQ to SQL can query, track and
 * save. Each column property raises PropertyChanging before a real change and PropertyChanged
 * after it, and the DataContext's change tracker uses these events to mark the entity as modified.
 * The TestMethods set and the MachineDefinition reference are kept consistent from both sides.
 * Adding to or removing from the set calls back into attach_TestMethods or detach_TestMethods.
 * Setting MachineDefinition updates the parent's AxisDefinitions set and copies the parent's Id
 * into the foreign-key field.
 */
namespace CartoTestRepository.Repositories.V1_2 {
	using System.Data.Linq;
	using System.Data.Linq.Mapping;
	using System.Data;
	using System.Collections.Generic;
	using System.Linq.Expressions;
	using System.ComponentModel;
	using System;

	[global::System.Data.Linq.Mapping.TableAttribute(Name="dbo.AxisDefinitions")]
	public class AxisDefinition : INotifyPropertyChanging, INotifyPropertyChanged {
		
		/// <summary>
		/// One instance is shared by every entity, because the changing event always reports an
		/// empty property name, so no new args object is needed per change.
		/// </summary>
		private static PropertyChangingEventArgs emptyChangingEventArgs = new PropertyChangingEventArgs(String.Empty);
		
		private System.Guid _Id;
		
		private string _AxisName;
		
		private double _MaterialExpansionCoefficient;
		
		private double _Resolution;
		
		/// <summary>
		/// Foreign-key column behind MachineDefinition; null means the axis belongs to no machine.
		/// The MachineDefinition setter writes this field directly, so it skips the check in its
		/// own property.
		/// </summary>
		private System.Nullable<System.Guid> _MachineDefinition_Id;
		
		private EntitySet<TestMethod> _TestMethods;
		
		private EntityRef<MachineDefinition> _MachineDefinition;
		
		public AxisDefinition() {
			// The callbacks make adding a TestMethod set its AxisDefinition back-reference to this
			// axis, and removing one clear it.
			this._TestMethods = new EntitySet<TestMethod>(new Action<TestMethod>(this.attach_TestMethods), new Action<TestMethod>(this.detach_TestMethods));
			this._MachineDefinition = default(EntityRef<MachineDefinition>);
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Id", DbType="UniqueIdentifier NOT NULL", IsPrimaryKey=true)]
		public System.Guid Id {
			get {
				return this._Id;
			}
			set {
				if ((this._Id != value)) {
					this.SendPropertyChanging();
					this._Id = value;
					this.SendPropertyChanged("Id");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_AxisName", DbType="NVarChar(MAX)")]
		public string AxisName {
			get {
				return this._AxisName;
			}
			set {
				if ((this._AxisName != value)) {
					this.SendPropertyChanging();
					this._AxisName = value;
					this.SendPropertyChanged("AxisName");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_MaterialExpansionCoefficient", DbType="Float NOT NULL")]
		public double MaterialExpansionCoefficient {
			get {
				return this._MaterialExpansionCoefficient;
			}
			set {
				if ((this._MaterialExpansionCoefficient != value)) {
					this.SendPropertyChanging();
					this._MaterialExpansionCoefficient = value;
					this.SendPropertyChanged("MaterialExpansionCoefficient");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Resolution", DbType="Float NOT NULL")]
		public double Resolution {
			get {
				return this._Resolution;
			}
			set {
				if ((this._Resolution != value)) {
					this.SendPropertyChanging();
					this._Resolution = value;
					this.SendPropertyChanged("Resolution");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_MachineDefinition_Id", DbType="UniqueIdentifier")]
		public System.Nullable<System.Guid> MachineDefinition_Id {
			get {
				return this._MachineDefinition_Id;
			}
			set {
				if ((this._MachineDefinition_Id != value)) {
					// Once the MachineDefinition reference has been loaded or assigned, the raw
					// key cannot be changed on its own, so the key and the referenced object never
					// disagree; change the MachineDefinition property instead.
					if (this._MachineDefinition.HasLoadedOrAssignedValue) {
						throw new System.Data.Linq.ForeignKeyReferenceAlreadyHasValueException();
					}
					this.SendPropertyChanging();
					this._MachineDefinition_Id = value;
					this.SendPropertyChanged("MachineDefinition_Id");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.AssociationAttribute(Name="AxisDefinition_TestMethod", Storage="_TestMethods", ThisKey="Id", OtherKey="AxisDefinition_Id")]
		public System.Data.Linq.EntitySet<TestMethod> TestMethods {
			get {
				return this._TestMethods;
			}
			set {
				// Assign replaces the contents, not the EntitySet instance, so the attach and
				// detach callbacks wired in the constructor stay in place.
				this._TestMethods.Assign(value);
			}
		}
		
		[global::System.Data.Linq.Mapping.AssociationAttribute(Name="MachineDefinition_AxisDefinition", Storage="_MachineDefinition", ThisKey="MachineDefinition_Id", OtherKey="Id", IsForeignKey=true)]
		public MachineDefinition MachineDefinition {
			get {
				return this._MachineDefinition.Entity;
			}
			set {
				MachineDefinition previousValue = this._MachineDefinition.Entity;
				// The block runs when the reference really changes, or when it was never loaded,
				// so even assigning null to an unloaded reference marks it assigned and fixes the
				// key.
				if (((previousValue != value) 
							|| (this._MachineDefinition.HasLoadedOrAssignedValue == false))) {
					this.SendPropertyChanging();
					if ((previousValue != null)) {
						// Entity is cleared before Remove so that any re-entrant call to this
						// setter during removal sees no previous value and stops there.
						this._MachineDefinition.Entity = null;
						previousValue.AxisDefinitions.Remove(this);
					}
					this._MachineDefinition.Entity = value;
					if ((value != null)) {
						// Entity already equals value at this point, so a re-entrant call with the
						// same value does nothing while the parent's set is updated.
						value.AxisDefinitions.Add(this);
						this._MachineDefinition_Id = value.Id;
					}
					else {
						// With no parent the key becomes null, and the column is written as NULL
						// on submit.
						this._MachineDefinition_Id = default(Nullable<System.Guid>);
					}
					this.SendPropertyChanged("MachineDefinition");
				}
			}
		}
		
		public event PropertyChangingEventHandler PropertyChanging;
		
		public event PropertyChangedEventHandler PropertyChanged;
		
		protected virtual void SendPropertyChanging() {
			if ((this.PropertyChanging != null)) {
				this.PropertyChanging(this, emptyChangingEventArgs);
			}
		}
		
		protected virtual void SendPropertyChanged(String propertyName) {
			if ((this.PropertyChanged != null)) {
				this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
			}
		}
		
		private void attach_TestMethods(TestMethod entity) {
			this.SendPropertyChanging();
			// Runs when a TestMethod is added to TestMethods; the changing notification fires
			// before the child is pointed at this axis.
			entity.AxisDefinition = this;
		}
		
		private void detach_TestMethods(TestMethod entity) {
			this.SendPropertyChanging();
			entity.AxisDefinition = null;
		}
	}
}
