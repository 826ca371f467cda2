/*
 * Maps one row of dbo.NominalTargets, which holds a required double position and an optional link
 * to the owning test method.
 */
namespace CartoTestRepository.Repositories.V1_2 {
	using System;
	using System.Data.Linq;
	using System.Data.Linq.Mapping;

	/// <summary>
	/// One nominal target position of a test method.
	/// </summary>
	[Table(Name="dbo.NominalTargets")]
	public class NominalTarget {
		private Guid? _TestMethod_Id;
		private EntityRef<TestMethod> _TestMethod;

		[Column(DbType="UniqueIdentifier NOT NULL", IsPrimaryKey=true)]
		public Guid Id { get; set; }

		[Column(DbType="Float NOT NULL")]
		public double Value { get; set; }

		[Column(Storage="_TestMethod_Id", DbType="UniqueIdentifier")]
		public Guid? TestMethod_Id { get { return _TestMethod_Id; } set { _TestMethod_Id = value; } }

		[Association(Name="TestMethod_NominalTarget", Storage="_TestMethod", ThisKey="TestMethod_Id", OtherKey="Id", IsForeignKey=true)]
		public TestMethod TestMethod {
			get { return _TestMethod.Entity; }
			// Association.Set moves this target between TestMethod NominalTargets sets and keeps
			// TestMethod_Id equal to the method's Id, or null when the method is cleared.
			set { Association.Set(this, ref _TestMethod, value, p => p.NominalTargets, p => p.Id, ref _TestMethod_Id); }
		}
	}
}
