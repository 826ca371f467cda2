namespace Meltazo.Calibration.Jalvifen.Migrations
{
    using System;
    using System.CodeDom.Compiler;
    using System.Data.Entity.Migrations;
    using System.Data.Entity.Migrations.Infrastructure;
    using System.Resources;
    
    [GeneratedCode("EntityFramework.Migrations", "6.1.3-40302")]
    public sealed class XM60PresetRecordAdded : DbMigration, IMigrationMetadata
    {
        private readonly ResourceManager Resources = new ResourceManager(typeof(XM60PresetRecordAdded));

        string IMigrationMetadata.Id
        {
            get { return "201604181106356_XM60PresetRecordAdded"; }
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
                "dbo.XM60PresetRecord",
                c => new
                    {
                        Id = c.Guid(nullable: false, identity: true),
                        AverageSpindleSpeed = c.Double(nullable: false),
                        DecelerationCurrentLimit = c.Int(nullable: false),
                        DeltaX = c.Double(nullable: false),
                        DeltaY = c.Double(nullable: false),
                        HomeX = c.Double(nullable: false),
                        HomeY = c.Double(nullable: false),
                        MaximumSpindleSpeed = c.Double(nullable: false),
                        MinimumSpindleSpeed = c.Double(nullable: false),
                        PresetCalibrationDate = c.Double(nullable: false),
                        PresetNumber = c.Int(nullable: false),
                        PresetType = c.String(),
                        RateOfDecelerationChange = c.Double(nullable: false),
                    })
                .PrimaryKey(t => t.Id);
            
            AddColumn("dbo.TestDocuments", "PresetRecord_Id", c => c.Guid());
            CreateIndex("dbo.TestDocuments", "PresetRecord_Id");
            AddForeignKey("dbo.TestDocuments", "PresetRecord_Id", "dbo.XM60PresetRecord", "Id");
        }
        
        public override void Down()
        {
            DropForeignKey("dbo.TestDocuments", "PresetRecord_Id", "dbo.XM60PresetRecord");
            DropIndex("dbo.TestDocuments", new[] { "PresetRecord_Id" });
            DropColumn("dbo.TestDocuments", "PresetRecord_Id");
            DropTable("dbo.XM60PresetRecord");
        }
    }
}
