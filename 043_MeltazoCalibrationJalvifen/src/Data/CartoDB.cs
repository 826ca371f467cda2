/*
 * Defines the Entity Framework context that stores test documents and their related calibration
 * data, along with the fluent mappings that shape their tables. The static constructor registers a
 * migrating initializer. Each instance constructor then calls Database.Initialize, so the first
 * context created brings the database up to the latest explicit migration before any query runs.
 * OnModelCreating adds the configuration classes below, which set cascade deletes, required links,
 * unmapped properties and fixed table names.
 */
using System.Diagnostics.CodeAnalysis;
using System.Data.Entity;
using System.Data.Entity.ModelConfiguration;
using Meltazo.Calibration.Jalvifen.Migrations;

namespace Meltazo.Calibration.Jalvifen.Data
{
    public class CartoDb : DbContext
    {
        public DbSet<Models.TestDocument> TestDocuments { get; set; }
        public DbSet<Models.TestMethod> TestMethods { get; set; }
        public DbSet<Models.ChannelInformation> ChannelInformation { get; set; }
        public DbSet<Models.MachineDefinition> Machines { get; set; }
        public DbSet<Models.AxisDefinition> Axes { get; set; }
        public DbSet<Models.DeviceRecord> DeviceRecords { get; set; }
        public DbSet<Models.CalibrationRecord> CalibrationRecords { get; set; }
        public DbSet<Models.SoftwareRecord> SoftwareRecords { get; set; }
        public DbSet<Models.TriggerSettings> TriggerSettings { get; set; }
        public DbSet<Models.Target> Targets { get; set; }
        public DbSet<Models.Tag> Tags { get; set; }
        public DbSet<Models.ChannelTestDocument> ChannelTestDocument { get; set; }
        public DbSet<Models.TargetTemplate> TargetTemplates { get; set; }
        public DbSet<Models.TestSummary> TestSummariesView { get; set; }

        /// <summary>
        /// A static constructor runs before the first instance is built, so the initializer is
        /// already registered when the instance constructor asks for initialization.
        /// </summary>
        static CartoDb()
        {
            // Migrate the database to the latest version automatically
            Database.SetInitializer( new MigrateDatabaseToLatestVersion<CartoDb , Configuration>() );
        }

        /// <summary>
        /// Uses the connection string or database named "Meltazo.Calibration.Carto".
        /// </summary>
        public CartoDb() : this( "Meltazo.Calibration.Carto" )
        {
        }

        public CartoDb( string databaseName ) : base( databaseName )
        {
            // With force set to false, the initializer runs only if it has not yet run for this
            // context type in the application domain, so later instances skip the migration check.
            Database.Initialize( force: false );
        }

        [SuppressMessage( "Microsoft.Design" , "CA1062:Validate arguments of public methods" , MessageId = "0" )]
        protected override void OnModelCreating( DbModelBuilder modelBuilder )
        {
            Guard.ArgumentNotNull( modelBuilder , "modelBuilder" );

            // A configuration class below takes effect only if it is added here; any class left
            // out falls back to EF conventions.
            modelBuilder.Configurations.Add( new TestDocumentConfiguration() );
            modelBuilder.Configurations.Add( new MachineConfigurationConfiguration() );
            modelBuilder.Configurations.Add( new AxisConfigurationConfiguration() );
            modelBuilder.Configurations.Add( new TestMethodConfiguration() );
            modelBuilder.Configurations.Add( new TagConfiguration() );
            modelBuilder.Configurations.Add( new TriggerSettingsConfiguration() );
            modelBuilder.Configurations.Add( new ErrorConfiguration() );
            modelBuilder.Configurations.Add( new ChannelInformationConfiguration() );
            modelBuilder.Configurations.Add( new TestSummariesViewConfiguration() );
        }
    }

    public class TestDocumentConfiguration : EntityTypeConfiguration<Models.TestDocument>
    {
        public TestDocumentConfiguration()
        {
            // Errors, environmental readings and equipment items each point to their document
            // through a nullable key, and deleting the document deletes them with it.
            HasMany( t => t.Errors ).WithOptional().WillCascadeOnDelete();
            HasMany( t => t.EnvironmentalLog ).WithOptional().WillCascadeOnDelete();
            HasMany( t => t.EquipmentList ).WithOptional().WillCascadeOnDelete();

            // The test method link is required, so a document cannot be saved without one and its
            // key column is non-nullable.
            HasRequired( t => t.TestMethod );
            // No inverse end is named here or in TagConfiguration, so EF conventions decide how
            // Tags pairs with Tag.TestDocuments.
            HasMany( t => t.Tags );
        }
    }

    public class TestMethodConfiguration : EntityTypeConfiguration<Models.TestMethod>
    {
        public TestMethodConfiguration()
        {
            // TargetSequence is not mapped, so it lives only in memory and is empty again when a
            // method is loaded.
            Ignore( t => t.TargetSequence );
            // Nominal targets are deleted together with their test method.
            HasMany( t => t.Targets ).WithOptional().WillCascadeOnDelete();
        }
    }

    public class TagConfiguration : EntityTypeConfiguration<Models.Tag>
    {
        public TagConfiguration()
        {
            HasMany( t => t.TestDocuments );
        }
    }

    public class TriggerSettingsConfiguration : EntityTypeConfiguration<Models.TriggerSettings>
    {
        public TriggerSettingsConfiguration()
        {
            // TriggerLimit is not stored, so after a reload it holds zero whatever value it had
            // when saved.
            Ignore( x => x.TriggerLimit );
        }
    }

    public class ErrorConfiguration : EntityTypeConfiguration<Models.Error>
    {
        public ErrorConfiguration()
        {
            // Every error must name a target, the target has no navigation back to its errors, and
            // deleting a target deletes its errors.
            HasRequired( t => t.Target ).WithMany().WillCascadeOnDelete();
        }
    }

    public class ChannelInformationConfiguration : EntityTypeConfiguration<Models.ChannelInformation>
    {
        public ChannelInformationConfiguration()
        {
            // Pins the table name, which EF would otherwise pluralize by convention.
            this.ToTable( "ChannelInformation" );
        }
    }

    public class MachineConfigurationConfiguration : EntityTypeConfiguration<Models.MachineDefinition>
    {
        /// <summary>Constructs the configuration for the machine configuration.</summary>
        public MachineConfigurationConfiguration() => HasMany( x => x.Axes );
    }

    public class AxisConfigurationConfiguration : EntityTypeConfiguration<Models.AxisDefinition>
    {
        /// <summary>Constructs the configuration for the axis configuration.</summary>
        public AxisConfigurationConfiguration() => HasMany( x => x.TestMethods );
    }


    public class TestSummariesViewConfiguration : EntityTypeConfiguration<Models.TestSummary>
    {
        public TestSummariesViewConfiguration()
        {
            // TestSummary does not derive from Identifiable, so its key is declared here; it maps
            // onto TestSummariesView, and Tags is left unmapped so it is never filled from that
            // source.
            HasKey( t => t.Id );

            ToTable( "TestSummariesView" );
            Ignore( t => t.Tags );
        }
    }
}
