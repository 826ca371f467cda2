/*
 * Maps a row of the DeviceRecords table, holding serial number, manufacturer and product text.
 * EquipmentItems is the parent side of a one-to-many link keyed on each item's DeviceInfo_Id. Its
 * attach and detach callbacks keep each item's DeviceRecord reference matched to its membership in
 * the set. Setters compare before writing and raise changing and then changed, so only real edits
 * mark the row as dirty for SubmitChanges.
 */
namespace CartoTestRepository.Repositories.V1_2 {
	using System.Data.Linq;
	using System.Data.Linq.Mapping;
	using System.Data;
	using System.Linq.Expressions;
	using System.ComponentModel;
	using System;

	[global::System.Data.Linq.Mapping.TableAttribute(Name="dbo.DeviceRecords")]
	public class DeviceRecord : INotifyPropertyChanging, INotifyPropertyChanged {
		
		private static PropertyChangingEventArgs emptyChangingEventArgs = new PropertyChangingEventArgs(String.Empty);
		
		private System.Guid _Id;
		
		private string _SerialNumber;
		
		private string _Manufacturer;
		
		private string _Product;
		
		/// <summary>
		/// Holds the items whose DeviceInfo_Id equals this Id; for an entity that comes from a
		/// context, the contents can be loaded from the database on first use.
		/// </summary>
		private EntitySet<EquipmentItem> _EquipmentItems;
		
		public DeviceRecord() {
			this._EquipmentItems = new EntitySet<EquipmentItem>(new Action<EquipmentItem>(this.attach_EquipmentItems), new Action<EquipmentItem>(this.detach_EquipmentItems));
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Id", DbType="UniqueIdentifier NOT NULL", IsPrimaryKey=true)]
		public System.Guid Id {
			get {
				return this._Id;
			}
			set {
				// Assigning the current Id again does nothing and raises no events.
				if ((this._Id != value)) {
					this.SendPropertyChanging();
					this._Id = value;
					this.SendPropertyChanged("Id");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_SerialNumber", DbType="NVarChar(MAX)")]
		public string SerialNumber {
			get {
				return this._SerialNumber;
			}
			set {
				// String != compares by value, so setting an equal but separate string raises no
				// events.
				if ((this._SerialNumber != value)) {
					this.SendPropertyChanging();
					this._SerialNumber = value;
					this.SendPropertyChanged("SerialNumber");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Manufacturer", DbType="NVarChar(MAX)")]
		public string Manufacturer {
			get {
				return this._Manufacturer;
			}
			set {
				if ((this._Manufacturer != value)) {
					this.SendPropertyChanging();
					this._Manufacturer = value;
					this.SendPropertyChanged("Manufacturer");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Product", DbType="NVarChar(MAX)")]
		public string Product {
			get {
				return this._Product;
			}
			set {
				if ((this._Product != value)) {
					this.SendPropertyChanging();
					this._Product = value;
					this.SendPropertyChanged("Product");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.AssociationAttribute(Name="DeviceRecord_EquipmentItem", Storage="_EquipmentItems", ThisKey="Id", OtherKey="DeviceInfo_Id")]
		public System.Data.Linq.EntitySet<EquipmentItem> EquipmentItems {
			get {
				return this._EquipmentItems;
			}
			set {
				// Assign keeps this EntitySet and its callbacks; only the contents change.
				this._EquipmentItems.Assign(value);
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
		
		/// <summary>
		/// Runs on Add: raises this record's changing notification, then links the item back to
		/// this record.
		/// </summary>
		private void attach_EquipmentItems(EquipmentItem entity) {
			this.SendPropertyChanging();
			entity.DeviceRecord = this;
		}
		
		/// <summary>
		/// Runs on Remove: unlinks the item from this record.
		/// </summary>
		private void detach_EquipmentItems(EquipmentItem entity) {
			this.SendPropertyChanging();
			entity.DeviceRecord = null;
		}
	}
}
