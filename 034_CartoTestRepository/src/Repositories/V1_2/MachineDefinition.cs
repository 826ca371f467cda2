/*
 * Maps dbo.MachineDefinitions as the parent side of two one-to-many links, one to axis definitions
 * and one to test documents, matched on their MachineDefinition_Id.
 */
namespace CartoTestRepository.Repositories.V1_2 {
	using System;
	using System.Data.Linq;
	using System.Data.Linq.Mapping;

	/// <summary>
	/// The machine under test; its axes and the test documents taken on it.
	/// </summary>
	[Table(Name="dbo.MachineDefinitions")]
	public class MachineDefinition {
		private EntitySet<AxisDefinition> _AxisDefinitions;
		private EntitySet<TestDocument> _TestDocuments;

		public MachineDefinition() {
			// Through these callbacks, adding a child to either set points its MachineDefinition
			// at this machine, and removing it sets that property to null.
			_AxisDefinitions = new EntitySet<AxisDefinition>(e => e.MachineDefinition = this, e => e.MachineDefinition = null);
			_TestDocuments = new EntitySet<TestDocument>(e => e.MachineDefinition = this, e => e.MachineDefinition = null);
		}

		[Column(DbType="UniqueIdentifier NOT NULL", IsPrimaryKey=true)]
		public Guid Id { get; set; }

		[Association(Name="MachineDefinition_AxisDefinition", Storage="_AxisDefinitions", ThisKey="Id", OtherKey="MachineDefinition_Id")]
		public EntitySet<AxisDefinition> AxisDefinitions { get { return _AxisDefinitions; } set { _AxisDefinitions.Assign(value); } }

		[Association(Name="MachineDefinition_TestDocument", Storage="_TestDocuments", ThisKey="Id", OtherKey="MachineDefinition_Id")]
		public EntitySet<TestDocument> TestDocuments { get { return _TestDocuments; } set { _TestDocuments.Assign(value); } }
	}
}
