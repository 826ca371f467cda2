/*
 * Fluent Entity Framework mappings for the calibration model, one configuration class per entity
 * type, each doing all its work in its constructor. The constructors declare relationships,
 * cascade deletes, unmapped properties, keys and table names. The mappings take effect once the
 * classes are added to a model builder's configurations. Through them, a test document owns its
 * errors, environmental log and equipment list, and a test method owns its targets.
 */
using System.Data.Entity;
using System.Data.Entity.ModelConfiguration;
using Meltazo.Calibration.Valrevia.LorveVik.Models;

namespace Meltazo.Calibration.Valrevia.LorveVik.Data
{
    [System.Diagnostics.CodeAnalysis.SuppressMessage("StyleCop.CSharp.MaintainabilityRules", "SA1402:FileMayOnlyContainASingleClass")]
    public class TestDocumentConfiguration : EntityTypeConfiguration<TestDocument>
    {
        public TestDocumentConfiguration()
        {
            // These optional relationships cascade on delete, so deleting a TestDocument also
            // deletes its error, environmental log and equipment rows instead of leaving them
            // orphaned.
            HasMany(t => t.Errors).WithOptional().WillCascadeOnDelete(true);
            HasMany(t => t.EnvironmentalLog).WithOptional().WillCascadeOnDelete(true);
            HasMany(t => t.EquipmentList).WithOptional().WillCascadeOnDelete(true);
            // TestMethod is required, so a document cannot be saved without one.
            HasRequired(t => t.TestMethod);
            HasMany(t => t.Tags);
        }
    }

    [System.Diagnostics.CodeAnalysis.SuppressMessage("StyleCop.CSharp.MaintainabilityRules", "SA1402:FileMayOnlyContainASingleClass")]
    public class TestMethodConfiguration : EntityTypeConfiguration<TestMethod>
    {
        public TestMethodConfiguration()
        {
            // TargetSequence is not mapped to a column, so its value is not persisted and holds
            // its default after loading.
            Ignore(t => t.TargetSequence);

            HasMany(t => t.Targets).WithOptional().WillCascadeOnDelete();
        }
    }

    [System.Diagnostics.CodeAnalysis.SuppressMessage("StyleCop.CSharp.MaintainabilityRules", "SA1402:FileMayOnlyContainASingleClass")]
    public class TagConfiguration : EntityTypeConfiguration<Tag>
    {
        public TagConfiguration()
        {
            HasMany(t => t.TestDocuments);
        }
    }

    public class TriggerSettingsConfiguration : EntityTypeConfiguration<TriggerSettings>
    {
        public TriggerSettingsConfiguration()
        {
            Ignore(x => x.TriggerLimit);
        }
    }

    public class ErrorConfiguration : EntityTypeConfiguration<Error>
    {
        public ErrorConfiguration()
        {
            // Every Error needs a Target, and deleting that target cascades to delete the errors
            // that reference it.
            HasRequired(t => t.Target).WithMany().WillCascadeOnDelete(true);
        }
    }

    public class ChannelInformationConfiguration : EntityTypeConfiguration<ChannelInformation>
    {
        public ChannelInformationConfiguration()
        {
            ToTable("ChannelInformation");
        }
    }

    public class MachineConfigurationConfiguration : EntityTypeConfiguration<MachineDefinition>
    {
        public MachineConfigurationConfiguration()
        {
            HasMany(x => x.Axes);
        }
    }

    public class AxisConfigurationConfiguration : EntityTypeConfiguration<AxisDefinition>
    {
        public AxisConfigurationConfiguration()
        {
            HasMany(x => x.TestMethods);
        }
    }

    public class TestSummariesViewConfiguration : EntityTypeConfiguration<TestSummary>
    {
        public TestSummariesViewConfiguration()
        {
            // Id is declared the key explicitly, and rows are read from the TestSummariesView
            // table name.
            HasKey(t => t.Id);
            ToTable("TestSummariesView");
        }
    }
}
