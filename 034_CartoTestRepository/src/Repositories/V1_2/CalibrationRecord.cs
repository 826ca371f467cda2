/*
 * Maps a row of the CalibrationRecords table for LINQ to SQL, holding a certificate number, a
 * calibration date and an organisation. The record is the parent side of a one-to-many link:
 * EquipmentItems holds the items whose CalibrationInfo_Id key equals this record's Id. The attach
 * and detach callbacks keep each item's CalibrationRecord reference matched to its membership in
 * the set. Setters raise change notifications only when the value differs, and the change tracker
 * relies on them to find modified rows.
 */
namespace CartoTestRepository.Repositories.V1_2 {
	using System.Data.Linq;
	using System.Data.Linq.Mapping;
	using System.Data;
	using System.Linq.Expressions;
	using System.ComponentModel;
	using System;

	[global::System.Data.Linq.Mapping.TableAttribute(Name="dbo.CalibrationRecords")]
	public class CalibrationRecord : INotifyPropertyChanging, INotifyPropertyChanged {
		
		private static PropertyChangingEventArgs emptyChangingEventArgs = new PropertyChangingEventArgs(String.Empty);
		
		private System.Guid _Id;
		
		private string _CertificateNumber;
		
		private System.DateTime _CalibrationDate;
		
		private string _CalibrationOrg;
		
		private EntitySet<EquipmentItem> _EquipmentItems;
		
		public CalibrationRecord() {
			// With these callbacks wired, every Add or Remove on EquipmentItems also updates the
			// item's back-reference.
			this._EquipmentItems = new EntitySet<EquipmentItem>(new Action<EquipmentItem>(this.attach_EquipmentItems), new Action<EquipmentItem>(this.detach_EquipmentItems));
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_Id", DbType="UniqueIdentifier NOT NULL", IsPrimaryKey=true)]
		public System.Guid Id {
			get {
				return this._Id;
			}
			set {
				// The != guard means that assigning the same Id raises no events, so the entity is
				// not marked as changed.
				if ((this._Id != value)) {
					this.SendPropertyChanging();
					this._Id = value;
					this.SendPropertyChanged("Id");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_CertificateNumber", DbType="NVarChar(MAX)")]
		public string CertificateNumber {
			get {
				return this._CertificateNumber;
			}
			set {
				if ((this._CertificateNumber != value)) {
					this.SendPropertyChanging();
					this._CertificateNumber = value;
					this.SendPropertyChanged("CertificateNumber");
				}
			}
		}
		
		/// <summary>
		/// DateTime is a value type, so the object side can never hold null, which matches the NOT
		/// NULL column.
		/// </summary>
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_CalibrationDate", DbType="DateTime NOT NULL")]
		public System.DateTime CalibrationDate {
			get {
				return this._CalibrationDate;
			}
			set {
				if ((this._CalibrationDate != value)) {
					this.SendPropertyChanging();
					this._CalibrationDate = value;
					this.SendPropertyChanged("CalibrationDate");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.ColumnAttribute(Storage="_CalibrationOrg", DbType="NVarChar(MAX)")]
		public string CalibrationOrg {
			get {
				return this._CalibrationOrg;
			}
			set {
				if ((this._CalibrationOrg != value)) {
					this.SendPropertyChanging();
					this._CalibrationOrg = value;
					this.SendPropertyChanged("CalibrationOrg");
				}
			}
		}
		
		[global::System.Data.Linq.Mapping.AssociationAttribute(Name="CalibrationRecord_EquipmentItem", Storage="_EquipmentItems", ThisKey="Id", OtherKey="CalibrationInfo_Id")]
		public System.Data.Linq.EntitySet<EquipmentItem> EquipmentItems {
			get {
				return this._EquipmentItems;
			}
			set {
				// Only the contents are swapped, so the constructor's callbacks survive when the
				// whole collection is replaced.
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
		/// Called on add: raises this record's changing event, then points the item at this record
		/// so both sides agree.
		/// </summary>
		private void attach_EquipmentItems(EquipmentItem entity) {
			this.SendPropertyChanging();
			entity.CalibrationRecord = this;
		}
		
		private void detach_EquipmentItems(EquipmentItem entity) {
			// Called on remove: clears the item's reference so it no longer points at this record.
			this.SendPropertyChanging();
			entity.CalibrationRecord = null;
		}
	}
}
