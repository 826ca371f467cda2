/*
 * Is the LINQ to SQL entry point for this schema: a DataContext that opens the connection,
 * translates queries over its tables into SQL, and tracks and submits changes to the entities.
 * Each table property returns GetTable for one entity type, so queries start from these
 * properties. SubmitChanges writes back whatever the tracked entities have reported as changed.
 * The mapping comes from the Table, Column and Association attributes on the entity classes.
 */
namespace CartoTestRepository.Repositories.V1_2 {
	using System.Data.Linq;
	using System.Data.Linq.Mapping;
	using System.Data;
	using System.Linq.Expressions;

	/// <summary>
	/// Gives the attribute mapping its database name; it matches the catalog that ConnectionBuilder
	/// puts into its connection string.
	/// </summary>
	[global::System.Data.Linq.Mapping.DatabaseAttribute(Name="Meltazo.Calibration.Carto")]
	public class Carto1_2DataContext : System.Data.Linq.DataContext {
		
		/// <summary>
		/// Built once and shared by every instance, so all contexts reuse one model read from the
		/// entity attributes.
		/// </summary>
		private static System.Data.Linq.Mapping.MappingSource mappingSource = new AttributeMappingSource();

		/// <summary>
		/// Takes a connection string, such as the one returned by
		/// ConnectionBuilder.CreateConnectionString.
		/// </summary>
		public Carto1_2DataContext(string connection) : 
				base(connection, mappingSource) {
		}

		/// <summary>
		/// Wraps a connection the caller already has, using the shared attribute mapping.
		/// </summary>
		public Carto1_2DataContext(System.Data.IDbConnection connection) : 
				base(connection, mappingSource) {
		}
		
		/// <summary>
		/// Lets a caller supply a different mapping instead of the attribute mapping; the parameter
		/// hides the static field of the same name.
		/// </summary>
		public Carto1_2DataContext(string connection, System.Data.Linq.Mapping.MappingSource mappingSource) : 
				base(connection, mappingSource) {
		}
		
		public Carto1_2DataContext(System.Data.IDbConnection connection, System.Data.Linq.Mapping.MappingSource mappingSource) : 
				base(connection, mappingSource) {
		}

		/// <summary>
		/// Queries composed on this property are translated to SQL and run only when they are
		/// enumerated.
		/// </summary>
		public System.Data.Linq.Table<AxisDefinition> AxisDefinitions {
			get {
				return this.GetTable<AxisDefinition>();
			}
		}
		
		public System.Data.Linq.Table<CalibrationRecord> CalibrationRecords {
			get {
				return this.GetTable<CalibrationRecord>();
			}
		}
		
		public System.Data.Linq.Table<ChannelInformation> ChannelInformations {
			get {
				return this.GetTable<ChannelInformation>();
			}
		}
		
		public System.Data.Linq.Table<ChannelTestDocument> ChannelTestDocuments {
			get {
				return this.GetTable<ChannelTestDocument>();
			}
		}
		
		public System.Data.Linq.Table<DeviceRecord> DeviceRecords {
			get {
				return this.GetTable<DeviceRecord>();
			}
		}
		
		public System.Data.Linq.Table<EnvironmentalReading> EnvironmentalReadings {
			get {
				return this.GetTable<EnvironmentalReading>();
			}
		}
		
		public System.Data.Linq.Table<EquipmentItem> EquipmentItems {
			get {
				return this.GetTable<EquipmentItem>();
			}
		}
		
		/// <summary>
		/// Error is this namespace's entity class, not an exception type.
		/// </summary>
		public System.Data.Linq.Table<Error> Errors {
			get {
				return this.GetTable<Error>();
			}
		}
		
		public System.Data.Linq.Table<MachineDefinition> MachineDefinitions {
			get {
				return this.GetTable<MachineDefinition>();
			}
		}
		
		public System.Data.Linq.Table<NominalTarget> NominalTargets {
			get {
				return this.GetTable<NominalTarget>();
			}
		}
		
		public System.Data.Linq.Table<SoftwareRecord> SoftwareRecords {
			get {
				return this.GetTable<SoftwareRecord>();
			}
		}
		
		public System.Data.Linq.Table<Tag> Tags {
			get {
				return this.GetTable<Tag>();
			}
		}
		
		public System.Data.Linq.Table<Target> Targets {
			get {
				return this.GetTable<Target>();
			}
		}
		
		public System.Data.Linq.Table<TargetTemplate> TargetTemplates {
			get {
				return this.GetTable<TargetTemplate>();
			}
		}
		
		public System.Data.Linq.Table<TestDocument> TestDocuments {
			get {
				return this.GetTable<TestDocument>();
			}
		}
		
		public System.Data.Linq.Table<TestDocumentTag> TestDocumentTags {
			get {
				return this.GetTable<TestDocumentTag>();
			}
		}
		
		public System.Data.Linq.Table<TestMethod> TestMethods {
			get {
				return this.GetTable<TestMethod>();
			}
		}
		
		public System.Data.Linq.Table<TriggerSetting> TriggerSettings {
			get {
				return this.GetTable<TriggerSetting>();
			}
		}
	}
}
