/*
 * Maps dbo.SoftwareRecords as the parent of test documents, joined on their SoftwareRecord_Id.
 */
namespace CartoTestRepository.Repositories.V1_2 {
	using System;
	using System.Data.Linq;
	using System.Data.Linq.Mapping;

	/// <summary>
	/// The software that recorded a test document.
	/// </summary>
	[Table(Name="dbo.SoftwareRecords")]
	public class SoftwareRecord {
		private EntitySet<TestDocument> _TestDocuments;

		public SoftwareRecord() {
			// Adding a document to this set sets its SoftwareRecord to this record; removing it
			// sets that property to null.
			_TestDocuments = new EntitySet<TestDocument>(e => e.SoftwareRecord = this, e => e.SoftwareRecord = null);
		}

		[Column(DbType="UniqueIdentifier NOT NULL", IsPrimaryKey=true)]
		public Guid Id { get; set; }

		[Association(Name="SoftwareRecord_TestDocument", Storage="_TestDocuments", ThisKey="Id", OtherKey="SoftwareRecord_Id")]
		public EntitySet<TestDocument> TestDocuments { get { return _TestDocuments; } set { _TestDocuments.Assign(value); } }
	}
}
