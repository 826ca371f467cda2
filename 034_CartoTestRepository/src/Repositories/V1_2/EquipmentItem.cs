/*
 * Maps one row of dbo.EquipmentItems for LINQ to SQL. Each of its three parents is held twice, as
 * a nullable foreign key and as an EntityRef. Each navigation setter passes both to
 * Association.Set, which removes the item from the old parent's EquipmentItems set and adds it to
 * the new parent's set. It then copies the new parent's Id into the key, or sets the key to null
 * when the parent is cleared.
 */
namespace CartoTestRepository.Repositories.V1_2 {
	using System;
	using System.Data.Linq;
	using System.Data.Linq.Mapping;

	/// <summary>
	/// One piece of equipment used in a test, with its device and calibration records.
	/// </summary>
	[Table(Name="dbo.EquipmentItems")]
	public class EquipmentItem {
		private Guid? _CalibrationInfo_Id;
		private Guid? _DeviceInfo_Id;
		private Guid? _TestDocument_Id;
		private EntityRef<CalibrationRecord> _CalibrationRecord;
		private EntityRef<DeviceRecord> _DeviceRecord;
		private EntityRef<TestDocument> _TestDocument;

		[Column(DbType="UniqueIdentifier NOT NULL", IsPrimaryKey=true)]
		public Guid Id { get; set; }

		/// <summary>
		/// Writing a key directly changes only the stored Guid; the matching EntityRef and the
		/// parents' EquipmentItems sets are left as they are.
		/// </summary>
		[Column(Storage="_CalibrationInfo_Id", DbType="UniqueIdentifier")]
		public Guid? CalibrationInfo_Id { get { return _CalibrationInfo_Id; } set { _CalibrationInfo_Id = value; } }

		[Column(Storage="_DeviceInfo_Id", DbType="UniqueIdentifier")]
		public Guid? DeviceInfo_Id { get { return _DeviceInfo_Id; } set { _DeviceInfo_Id = value; } }

		[Column(Storage="_TestDocument_Id", DbType="UniqueIdentifier")]
		public Guid? TestDocument_Id { get { return _TestDocument_Id; } set { _TestDocument_Id = value; } }

		[Association(Name="CalibrationRecord_EquipmentItem", Storage="_CalibrationRecord", ThisKey="CalibrationInfo_Id", OtherKey="Id", IsForeignKey=true)]
		public CalibrationRecord CalibrationRecord {
			get { return _CalibrationRecord.Entity; }
			// Reassigning the record already held returns at once. Otherwise the reference is set
			// before the item is added to the new record's set.
			set { Association.Set(this, ref _CalibrationRecord, value, p => p.EquipmentItems, p => p.Id, ref _CalibrationInfo_Id); }
		}

		[Association(Name="DeviceRecord_EquipmentItem", Storage="_DeviceRecord", ThisKey="DeviceInfo_Id", OtherKey="Id", IsForeignKey=true)]
		public DeviceRecord DeviceRecord {
			get { return _DeviceRecord.Entity; }
			set { Association.Set(this, ref _DeviceRecord, value, p => p.EquipmentItems, p => p.Id, ref _DeviceInfo_Id); }
		}

		[Association(Name="TestDocument_EquipmentItem", Storage="_TestDocument", ThisKey="TestDocument_Id", OtherKey="Id", IsForeignKey=true)]
		public TestDocument TestDocument {
			get { return _TestDocument.Entity; }
			set { Association.Set(this, ref _TestDocument, value, p => p.EquipmentItems, p => p.Id, ref _TestDocument_Id); }
		}
	}
}
