/*
 * Maps one sensor reading from the EnvironmentalReadings table: when it was taken, a status code,
 * the sensor's name, unit and value, and optionally the test document it belongs to. The
 * TestDocument reference and the nullable TestDocument_Id key are kept in step. Setting the
 * reference updates the key and the document's EnvironmentalReadings set, and setting the key
 * directly is refused once the reference is loaded. Setters raise changing and changed events only
 * when the value differs, and the DataContext uses them to decide what to update.
 */
namespace CartoTestRepository.Repositories.V1_2 {
	using System.Data.Linq;
	using System.Data.Linq.Mapping;
	using System.Data;
	using System.Collections.Generic;
	using System.Linq.Expressions;
	using System.ComponentModel;
	using System;

	[global::System.Data.Linq.Mapping.TableAttribute(Name="dbo.EnvironmentalReadings")]
	public class EnvironmentalReading : INotifyPropertyChanging, INotifyPropertyChanged {
		
		private static PropertyChangingEventArgs emptyChangingEventArgs = new PropertyChangingEventArgs(String.Empty);
		
		private System.Guid _Id;
		
		private System.DateTime _Timestamp;
		
		/// <summary>
		/// Stored as a plain int; the mapping gives its values no meaning.
		/// </summary>
		private int _Status;
		
		private string _SensorName;
		
		private string _Unit;
		
		private double _Value;
		
		/// <summary>
		/// Nullable key, so a reading can exist without a test document.
		/// </summary>
		private System.Nullable<System.Guid> _TestDocument_Id;
		
		private EntityRef<TestDocument> _TestDocument;
		
		public EnvironmentalReading() {
			this._TestDocument = default(EntityRef<TestDocument>);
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
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Timestamp", DbType="DateTime NOT NULL")]
		public System.DateTime Timestamp {
			get {
				return this._Timestamp;
			}
			set {
				if ((this._Timestamp != value)) {
					this.SendPropertyChanging();
					this._Timestamp = value;
					this.SendPropertyChanged("Timestamp");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Status", DbType="Int NOT NULL")]
		public int Status {
			get {
				return this._Status;
			}
			set {
				if ((this._Status != value)) {
					this.SendPropertyChanging();
					this._Status = value;
					this.SendPropertyChanged("Status");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_SensorName", DbType="NVarChar(MAX)")]
		public string SensorName {
			get {
				return this._SensorName;
			}
			set {
				if ((this._SensorName != value)) {
					this.SendPropertyChanging();
					this._SensorName = value;
					this.SendPropertyChanged("SensorName");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Unit", DbType="NVarChar(MAX)")]
		public string Unit {
			get {
				return this._Unit;
			}
			set {
				if ((this._Unit != value)) {
					this.SendPropertyChanging();
					this._Unit = value;
					this.SendPropertyChanged("Unit");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Value", DbType="Float NOT NULL")]
		public double Value {
			get {
				return this._Value;
			}
			set {
				// NaN != NaN is true, so assigning NaN when the value is already NaN still raises
				// both events and marks the row as changed.
				if ((this._Value != value)) {
					this.SendPropertyChanging();
					this._Value = value;
					this.SendPropertyChanged("Value");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_TestDocument_Id", DbType="UniqueIdentifier")]
		public System.Nullable<System.Guid> TestDocument_Id {
			get {
				return this._TestDocument_Id;
			}
			set {
				if ((this._TestDocument_Id != value)) {
					// A direct key edit is refused once the document reference has been loaded or
					// set, so the key and the object cannot disagree; to move a reading, set
					// TestDocument.
					if (this._TestDocument.HasLoadedOrAssignedValue) {
						throw new System.Data.Linq.ForeignKeyReferenceAlreadyHasValueException();
					}
					this.SendPropertyChanging();
					this._TestDocument_Id = value;
					this.SendPropertyChanged("TestDocument_Id");
				}
			}
		}
		
		/// <summary>
		/// There is no DeleteOnNull here, unlike ChannelTestDocument: clearing the reference nulls
		/// the key, and the reading row is kept and updated with a NULL TestDocument_Id.
		/// </summary>
		[global::System.Data.Linq.Mapping.AssociationAttribute(Name="TestDocument_EnvironmentalReading", Storage="_TestDocument", ThisKey="TestDocument_Id", OtherKey="Id", IsForeignKey=true, DeleteRule="CASCADE")]
		public TestDocument TestDocument {
			get {
				return this._TestDocument.Entity;
			}
			set {
				TestDocument previousValue = this._TestDocument.Entity;
				// Example: for a reading loaded with document A and then set to document B, the
				// block runs, the reading leaves A's set, joins B's set, and takes B.Id as its
				// key.
				if (((previousValue != value) 
							|| (this._TestDocument.HasLoadedOrAssignedValue == false))) {
					this.SendPropertyChanging();
					if ((previousValue != null)) {
						// Entity is cleared first, so any re-entrant call to this setter during
						// A's removal finds nothing to undo.
						this._TestDocument.Entity = null;
						previousValue.EnvironmentalReadings.Remove(this);
					}
					this._TestDocument.Entity = value;
					if ((value != null)) {
						value.EnvironmentalReadings.Add(this);
						this._TestDocument_Id = value.Id;
					}
					else {
						// The null key is saved as NULL, which detaches the reading from its
						// document without deleting it.
						this._TestDocument_Id = default(Nullable<System.Guid>);
					}
					this.SendPropertyChanged("TestDocument");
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
	}
}
