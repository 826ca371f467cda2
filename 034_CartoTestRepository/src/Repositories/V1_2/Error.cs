/*
 * Maps one row of dbo.Errors, linked to at most one channel, one target and one test document.
 * Each link keeps a nullable key and an EntityRef side by side. Its setter passes both to
 * Association.Set along with the parent's Errors set, so changing the link moves this error
 * between those sets and rewrites the key.
 */
namespace CartoTestRepository.Repositories.V1_2 {
	using System;
	using System.Data.Linq;
	using System.Data.Linq.Mapping;

	/// <summary>
	/// An error recorded against a test document, a target or a channel.
	/// </summary>
	[Table(Name="dbo.Errors")]
	public class Error {
		private Guid? _ChannelInformation_Id;
		private Guid? _Target_Id;
		private Guid? _TestDocument_Id;
		private EntityRef<ChannelInformation> _ChannelInformation;
		private EntityRef<Target> _Target;
		private EntityRef<TestDocument> _TestDocument;

		[Column(DbType="UniqueIdentifier NOT NULL", IsPrimaryKey=true)]
		public Guid Id { get; set; }

		/// <summary>
		/// Assigning the key here does not load or change ChannelInformation or any Errors set;
		/// only the navigation setters keep them in step.
		/// </summary>
		[Column(Storage="_ChannelInformation_Id", DbType="UniqueIdentifier")]
		public Guid? ChannelInformation_Id { get { return _ChannelInformation_Id; } set { _ChannelInformation_Id = value; } }

		[Column(Storage="_Target_Id", DbType="UniqueIdentifier")]
		public Guid? Target_Id { get { return _Target_Id; } set { _Target_Id = value; } }

		[Column(Storage="_TestDocument_Id", DbType="UniqueIdentifier")]
		public Guid? TestDocument_Id { get { return _TestDocument_Id; } set { _TestDocument_Id = value; } }

		[Association(Name="ChannelInformation_Error", Storage="_ChannelInformation", ThisKey="ChannelInformation_Id", OtherKey="Id", IsForeignKey=true)]
		public ChannelInformation ChannelInformation {
			get { return _ChannelInformation.Entity; }
			set { Association.Set(this, ref _ChannelInformation, value, p => p.Errors, p => p.Id, ref _ChannelInformation_Id); }
		}

		[Association(Name="Target_Error", Storage="_Target", ThisKey="Target_Id", OtherKey="Id", IsForeignKey=true)]
		public Target Target {
			get { return _Target.Entity; }
			// Setting Target to null removes this error from the old target's Errors set and sets
			// Target_Id to null.
			set { Association.Set(this, ref _Target, value, p => p.Errors, p => p.Id, ref _Target_Id); }
		}

		[Association(Name="TestDocument_Error", Storage="_TestDocument", ThisKey="TestDocument_Id", OtherKey="Id", IsForeignKey=true)]
		public TestDocument TestDocument {
			get { return _TestDocument.Entity; }
			set { Association.Set(this, ref _TestDocument, value, p => p.Errors, p => p.Id, ref _TestDocument_Id); }
		}
	}
}
