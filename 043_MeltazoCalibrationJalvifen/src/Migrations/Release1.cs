namespace Meltazo.Calibration.Jalvifen.Migrations
{
    using System;
    using System.CodeDom.Compiler;
    using System.Data.Entity.Migrations;
    using System.Data.Entity.Migrations.Infrastructure;
    using System.Resources;
    
    [GeneratedCode("EntityFramework.Migrations", "6.1.3-40302")]
    public sealed class Release1 : DbMigration, IMigrationMetadata
    {
        private readonly ResourceManager Resources = new ResourceManager(typeof(Release1));
        
        string IMigrationMetadata.Id
        {
            get { return "201505180955061_Release1"; }
        }
        
        string IMigrationMetadata.Source
        {
            get { return null; }
        }
        
        string IMigrationMetadata.Target
        {
            get { return Resources.GetString("Target"); }
        }
        
        public override void Up()
        {
            CreateTable(
                "dbo.CalibrationRecords",
                c => new
                    {
                        Id = c.Guid(nullable: false, identity: true),
                        CalibratedBy = c.String(),
                        CalibrationDate = c.DateTime(nullable: false),
                        ServiceOrganisation = c.String(),
                    })
                .PrimaryKey(t => t.Id);
            
            CreateTable(
                "dbo.ChannelInformation",
                c => new
                    {
                        Id = c.Guid(nullable: false, identity: true),
                        Name = c.String(),
                        Channel = c.String(),
                    })
                .PrimaryKey(t => t.Id);
            
            CreateTable(
                "dbo.ChannelTestDocuments",
                c => new
                    {
                        Channel_Id = c.Guid(nullable: false),
                        TestDocument_Id = c.Guid(nullable: false),
                    })
                .PrimaryKey(t => new { t.Channel_Id, t.TestDocument_Id })
                .ForeignKey("dbo.ChannelInformation", t => t.Channel_Id, cascadeDelete: true)
                .ForeignKey("dbo.TestDocuments", t => t.TestDocument_Id, cascadeDelete: true)
                .Index(t => t.Channel_Id)
                .Index(t => t.TestDocument_Id);
            
            CreateTable(
                "dbo.TestDocuments",
                c => new
                    {
                        Id = c.Guid(nullable: false, identity: true),
                        DateTime = c.DateTime(nullable: false),
                        SoftwareVersion = c.String(),
                        Operator = c.String(),
                        Program = c.String(),
                        Machine_Id = c.Guid(nullable: false),
                        SoftwareRecord_Id = c.Guid(),
                        TestMethod_Id = c.Guid(nullable: false),
                    })
                .PrimaryKey(t => t.Id)
                .ForeignKey("dbo.Machines", t => t.Machine_Id, cascadeDelete: true)
                .ForeignKey("dbo.SoftwareRecords", t => t.SoftwareRecord_Id)
                .ForeignKey("dbo.TestMethods", t => t.TestMethod_Id, cascadeDelete: true)
                .Index(t => t.Machine_Id)
                .Index(t => t.SoftwareRecord_Id)
                .Index(t => t.TestMethod_Id);
            
            CreateTable(
                "dbo.EnvironmentalReadings",
                c => new
                    {
                        Id = c.Guid(nullable: false, identity: true),
                        TimeOfReadingUtc = c.DateTime(nullable: false),
                        Sensor = c.Int(nullable: false),
                        Parameter = c.String(),
                        Units = c.String(),
                        Value = c.Double(nullable: false),
                        TestDocument_Id = c.Guid(nullable: false),
                    })
                .PrimaryKey(t => t.Id)
                .ForeignKey("dbo.TestDocuments", t => t.TestDocument_Id, cascadeDelete: true)
                .Index(t => t.TestDocument_Id);
            
            CreateTable(
                "dbo.EquipmentItems",
                c => new
                    {
                        Id = c.Guid(nullable: false, identity: true),
                        CalibrationInfo_Id = c.Guid(nullable: false),
                        DeviceInfo_Id = c.Guid(nullable: false),
                        TestDocument_Id = c.Guid(nullable: false),
                    })
                .PrimaryKey(t => t.Id)
                .ForeignKey("dbo.CalibrationRecords", t => t.CalibrationInfo_Id)
                .ForeignKey("dbo.DeviceRecords", t => t.DeviceInfo_Id)
                .ForeignKey("dbo.TestDocuments", t => t.TestDocument_Id, cascadeDelete: true)
                .Index(t => t.CalibrationInfo_Id)
                .Index(t => t.DeviceInfo_Id)
                .Index(t => t.TestDocument_Id);
            
            CreateTable(
                "dbo.DeviceRecords",
                c => new
                    {
                        Id = c.Guid(nullable: false, identity: true),
                        DeviceName = c.String(),
                        SerialNumber = c.String(),
                        Description = c.String(),
                    })
                .PrimaryKey(t => t.Id);
            
            CreateTable(
                "dbo.Errors",
                c => new
                    {
                        Id = c.Guid(nullable: false, identity: true),
                        MeasuredValue = c.Double(nullable: false),
                        Units = c.String(),
                        HasOccurred = c.Boolean(nullable: false),
                        OccurredAtUtc = c.DateTime(nullable: false),
                        ChannelInformation_Id = c.Guid(),
                        Target_Id = c.Guid(),
                        TestDocument_Id = c.Guid(nullable: false),
                    })
                .PrimaryKey(t => t.Id)
                .ForeignKey("dbo.ChannelInformation", t => t.ChannelInformation_Id)
                .ForeignKey("dbo.Targets", t => t.Target_Id)
                .ForeignKey("dbo.TestDocuments", t => t.TestDocument_Id, cascadeDelete: true)
                .Index(t => t.ChannelInformation_Id)
                .Index(t => t.Target_Id)
                .Index(t => t.TestDocument_Id);
            
            CreateTable(
                "dbo.Targets",
                c => new
                    {
                        Id = c.Guid(nullable: false, identity: true),
                        OffsetFromNominalInMmSec = c.Double(nullable: false),
                        TealeTolerancePositive = c.Int(nullable: false),
                        TealeToleranceNegative = c.Int(nullable: false),
                        ISOTolerance = c.Int(nullable: false),
                        ASMETolerance = c.Int(nullable: false),
                    })
                .PrimaryKey(t => t.Id);
            
            CreateTable(
                "dbo.Machines",
                c => new
                    {
                        Id = c.Guid(nullable: false, identity: true),
                        MachineName = c.String(),
                        MachineSerialNumber = c.Double(nullable: false),
                    })
                .PrimaryKey(t => t.Id);
            
            CreateTable(
                "dbo.SoftwareRecords",
                c => new
                    {
                        Id = c.Guid(nullable: false, identity: true),
                        Name = c.String(),
                        Version = c.String(),
                        Revision = c.String(),
                    })
                .PrimaryKey(t => t.Id);
            
            CreateTable(
                "dbo.Tags",
                c => new
                    {
                        Id = c.Guid(nullable: false, identity: true),
                        Text = c.String(),
                    })
                .PrimaryKey(t => t.Id);
            
            CreateTable(
                "dbo.TestMethods",
                c => new
                    {
                        Id = c.Guid(nullable: false, identity: true),
                        IsMetric = c.Boolean(nullable: false),
                        SamplingRateInMM = c.Double(nullable: false),
                        FeedRateInMmMin = c.String(),
                        Repeats = c.Int(nullable: false),
                        FixedOffset = c.Double(nullable: false),
                        TriggerSettings_Id = c.Guid(nullable: false),
                    })
                .PrimaryKey(t => t.Id)
                .ForeignKey("dbo.TriggerSettings", t => t.TriggerSettings_Id, cascadeDelete: true)
                .Index(t => t.TriggerSettings_Id);
            
            CreateTable(
                "dbo.NominalTargets",
                c => new
                    {
                        Id = c.Guid(nullable: false, identity: true),
                        NominalPositionInMm = c.Double(nullable: false),
                        Direction = c.Int(nullable: false),
                        TestMethod_Id = c.Guid(nullable: false),
                    })
                .PrimaryKey(t => t.Id)
                .ForeignKey("dbo.TestMethods", t => t.TestMethod_Id, cascadeDelete: true)
                .Index(t => t.TestMethod_Id);
            
            CreateTable(
                "dbo.TriggerSettings",
                c => new
                    {
                        Id = c.Guid(nullable: false, identity: true),
                        Trigger = c.String(),
                        DelayContinuousMode = c.Double(nullable: false),
                        DelayOnTarget = c.Double(nullable: false),
                        DelayPointToPoint = c.Double(nullable: false),
                    })
                .PrimaryKey(t => t.Id);
            
            CreateTable(
                "dbo.TestDocumentTags",
                c => new
                    {
                        TestDocument_Id = c.Guid(nullable: false),
                        Tag_Id = c.Guid(nullable: false),
                    })
                .PrimaryKey(t => new { t.TestDocument_Id, t.Tag_Id })
                .ForeignKey("dbo.TestDocuments", t => t.TestDocument_Id, cascadeDelete: true)
                .ForeignKey("dbo.Tags", t => t.Tag_Id, cascadeDelete: true)
                .Index(t => t.TestDocument_Id)
                .Index(t => t.Tag_Id);
        }
        
        public override void Down()
        {
            DropForeignKey("dbo.ChannelTestDocuments", "TestDocument_Id", "dbo.TestDocuments");
            DropForeignKey("dbo.TestDocuments", "TestMethod_Id", "dbo.TestMethods");
            DropForeignKey("dbo.TestMethods", "TriggerSettings_Id", "dbo.TriggerSettings");
            DropForeignKey("dbo.NominalTargets", "TestMethod_Id", "dbo.TestMethods");
            DropForeignKey("dbo.TestDocumentTags", "Tag_Id", "dbo.Tags");
            DropForeignKey("dbo.TestDocumentTags", "TestDocument_Id", "dbo.TestDocuments");
            DropForeignKey("dbo.TestDocuments", "SoftwareRecord_Id", "dbo.SoftwareRecords");
            DropForeignKey("dbo.TestDocuments", "Machine_Id", "dbo.Machines");
            DropForeignKey("dbo.Errors", "TestDocument_Id", "dbo.TestDocuments");
            DropForeignKey("dbo.Errors", "Target_Id", "dbo.Targets");
            DropForeignKey("dbo.Errors", "ChannelInformation_Id", "dbo.ChannelInformation");
            DropForeignKey("dbo.EquipmentItems", "TestDocument_Id", "dbo.TestDocuments");
            DropForeignKey("dbo.EquipmentItems", "DeviceInfo_Id", "dbo.DeviceRecords");
            DropForeignKey("dbo.EquipmentItems", "CalibrationInfo_Id", "dbo.CalibrationRecords");
            DropForeignKey("dbo.EnvironmentalReadings", "TestDocument_Id", "dbo.TestDocuments");
            DropForeignKey("dbo.ChannelTestDocuments", "Channel_Id", "dbo.ChannelInformation");
            DropIndex("dbo.TestDocumentTags", new[] { "Tag_Id" });
            DropIndex("dbo.TestDocumentTags", new[] { "TestDocument_Id" });
            DropIndex("dbo.NominalTargets", new[] { "TestMethod_Id" });
            DropIndex("dbo.TestMethods", new[] { "TriggerSettings_Id" });
            DropIndex("dbo.Errors", new[] { "TestDocument_Id" });
            DropIndex("dbo.Errors", new[] { "Target_Id" });
            DropIndex("dbo.Errors", new[] { "ChannelInformation_Id" });
            DropIndex("dbo.EquipmentItems", new[] { "TestDocument_Id" });
            DropIndex("dbo.EquipmentItems", new[] { "DeviceInfo_Id" });
            DropIndex("dbo.EquipmentItems", new[] { "CalibrationInfo_Id" });
            DropIndex("dbo.EnvironmentalReadings", new[] { "TestDocument_Id" });
            DropIndex("dbo.TestDocuments", new[] { "TestMethod_Id" });
            DropIndex("dbo.TestDocuments", new[] { "SoftwareRecord_Id" });
            DropIndex("dbo.TestDocuments", new[] { "Machine_Id" });
            DropIndex("dbo.ChannelTestDocuments", new[] { "TestDocument_Id" });
            DropIndex("dbo.ChannelTestDocuments", new[] { "Channel_Id" });
            DropTable("dbo.TestDocumentTags");
            DropTable("dbo.TriggerSettings");
            DropTable("dbo.NominalTargets");
            DropTable("dbo.TestMethods");
            DropTable("dbo.Tags");
            DropTable("dbo.SoftwareRecords");
            DropTable("dbo.Machines");
            DropTable("dbo.Targets");
            DropTable("dbo.Errors");
            DropTable("dbo.DeviceRecords");
            DropTable("dbo.EquipmentItems");
            DropTable("dbo.EnvironmentalReadings");
            DropTable("dbo.TestDocuments");
            DropTable("dbo.ChannelTestDocuments");
            DropTable("dbo.ChannelInformation");
            DropTable("dbo.CalibrationRecords");
        }
    }
}
