/*
 * Maps dbo.Tags. A tag reaches its test documents only through the TestDocumentTag rows that carry
 * its Id in Tag_Id.
 */
namespace CartoTestRepository.Repositories.V1_2 {
	using System;
	using System.Data.Linq;
	using System.Data.Linq.Mapping;

	/// <summary>
	/// A tag that test documents are linked to through TestDocumentTag rows.
	/// </summary>
	[Table(Name="dbo.Tags")]
	public class Tag {
		private EntitySet<TestDocumentTag> _TestDocumentTags;

		public Tag() {
			// Adding a TestDocumentTag to this set points its Tag here, and removing one sets its
			// Tag to null.
			_TestDocumentTags = new EntitySet<TestDocumentTag>(e => e.Tag = this, e => e.Tag = null);
		}

		[Column(DbType="UniqueIdentifier NOT NULL", IsPrimaryKey=true)]
		public Guid Id { get; set; }

		[Association(Name="Tag_TestDocumentTag", Storage="_TestDocumentTags", ThisKey="Id", OtherKey="Tag_Id")]
		public EntitySet<TestDocumentTag> TestDocumentTags { get { return _TestDocumentTags; } set { _TestDocumentTags.Assign(value); } }
	}
}
