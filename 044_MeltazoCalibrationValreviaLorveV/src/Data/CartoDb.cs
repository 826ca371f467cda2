namespace Meltazo.Calibration.Valrevia.LorveVik.Data
{
    using System;
    using System.Data.Entity;
    using System.Diagnostics.CodeAnalysis;
    using Microsoft.Practices.Unity.Utility;
    using Models;
    using Models.XM60;

    /// <summary>CartoDb.</summary>
    /// <seealso cref="System.Data.Entity.DbContext" />
    public class CartoDb : DbContext
    {
        /// <summary>Initializes a new instance of the <see cref="CartoDb" /> class.</summary>
        public CartoDb()
        {
        }

        /// <summary>Initializes a new instance of the <see cref="CartoDb" /> class.</summary>
        /// <param name="databaseName">Name of the database.</param>
        public CartoDb(String databaseName)
            : base(databaseName)
        {
            // Initialization runs straight away, so creating or checking the named database
            // happens here rather than on first query.
            this.Database.Initialize(false);
        }

        /// <summary>Initializes a new instance of the <see cref="CartoDb" /> class.</summary>
        /// <param name="databaseName">Name of the database.</param>
        /// <param name="force">if set to <c>true</c> [force].</param>
        public CartoDb(String databaseName, Boolean force)
            : base(databaseName)
        {
            // With force set, the initializer runs even if it already ran for this context in the
            // same process.
            this.Database.Initialize(force);
        }

        /// <summary>Gets or sets the axes.</summary>
        /// <value>The axes.</value>
        public DbSet<AxisDefinition> Axes { get; set; }

        /// <summary>Gets or sets the calibration records.</summary>
        /// <value>The calibration records.</value>
        public DbSet<CalibrationRecord> CalibrationRecords { get; set; }

        /// <summary>Gets or sets the channel information.</summary>
        /// <value>The channel information.</value>
        public DbSet<ChannelInformation> ChannelInformation { get; set; }

        /// <summary>Gets or sets the channel test document.</summary>
        /// <value>The channel test document.</value>
        public DbSet<ChannelTestDocument> ChannelTestDocument { get; set; }

        /// <summary>Gets or sets the device records.</summary>
        /// <value>The device records.</value>
        public DbSet<DeviceRecord> DeviceRecords { get; set; }

        /// <summary>Gets or sets the machines.</summary>
        /// <value>The machines.</value>
        public DbSet<MachineDefinition> Machines { get; set; }

        /// <summary>Gets or sets the software records.</summary>
        /// <value>The software records.</value>
        public DbSet<SoftwareRecord> SoftwareRecords { get; set; }

        /// <summary>Gets or sets the tags.</summary>
        /// <value>The tags.</value>
        public DbSet<Tag> Tags { get; set; }

        /// <summary>Gets or sets the targets.</summary>
        /// <value>The targets.</value>
        public DbSet<Target> Targets { get; set; }

        /// <summary>Gets or sets the target templates.</summary>
        /// <value>The target templates.</value>
        public DbSet<TargetTemplate> TargetTemplates { get; set; }

        /// <summary>Gets or sets the test documents.</summary>
        /// <value>The test documents.</value>
        public DbSet<TestDocument> TestDocuments { get; set; }

        /// <summary>Gets or sets the test methods.</summary>
        /// <value>The test methods.</value>
        public DbSet<TestMethod> TestMethods { get; set; }

        /// <summary>Gets or sets the test summaries.</summary>
        /// <value>The test summaries.</value>
        public DbSet<TestSummary> TestSummariesView { get; set; }

        /// <summary>Gets or sets the trigger settings.</summary>
        /// <value>The trigger settings.</value>
        public DbSet<TriggerSettings> TriggerSettings { get; set; }

        /// <summary>Gets or sets the datum records.</summary>
        /// <value>The datum records.</value>
        public DbSet<DatumRecord> DatumRecords { get; set; }

        /// <summary>Gets or sets the test preset records.</summary>
        /// <value>The XM-60 test preset records.</value>
        public DbSet<XM60PresetRecord> TestPresetRecords { get; set; }

        /// <summary>Called when [model creating].</summary>
        /// <param name="modelBuilder">The model builder.</param>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        protected override void OnModelCreating(DbModelBuilder modelBuilder)
        {
            // Throws ArgumentNullException on a null builder before any configuration is added.
            Guard.ArgumentNotNull(modelBuilder, "modelBuilder");
            // Each configuration class maps one entity; an entity added to the model without one
            // falls back to Entity Framework conventions.
            modelBuilder.Configurations.Add(new TestDocumentConfiguration());
            modelBuilder.Configurations.Add(new MachineConfigurationConfiguration());
            modelBuilder.Configurations.Add(new AxisConfigurationConfiguration());
            modelBuilder.Configurations.Add(new TestMethodConfiguration());
            modelBuilder.Configurations.Add(new TagConfiguration());
            modelBuilder.Configurations.Add(new TriggerSettingsConfiguration());
            modelBuilder.Configurations.Add(new ErrorConfiguration());
            modelBuilder.Configurations.Add(new ChannelInformationConfiguration());
            // The test summaries set is mapped through its own configuration, so TestSummary rows
            // come from that mapping.
            modelBuilder.Configurations.Add(new TestSummariesViewConfiguration());
        }
    }
}
