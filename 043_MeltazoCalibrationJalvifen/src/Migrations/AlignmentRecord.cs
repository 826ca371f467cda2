/*
 * Entity Framework schema migration that replaces the TestDocuments links to datum and preset
 * records with one nullable link to a new alignment-record table, and adds a string orientation
 * column. Up removes the old constraints first, builds the new table and key, then drops the old
 * columns and tables. Down rebuilds the old tables and reverses each step in mirrored order.
 * Neither direction copies rows between the old and new tables.
 */
namespace Meltazo.Calibration.Jalvifen.Migrations
{
    using System;
    using System.Data.Entity.Migrations;

    public sealed partial class AlignmentRecord : DbMigration
    {
        public override void Up()
        {
            // Foreign keys and indexes go first, because the database refuses to drop a column or
            // table that a constraint or index still references.
            DropForeignKey("dbo.TestDocuments", "DatumRecord_Id", "dbo.DatumRecords");
            DropForeignKey("dbo.TestDocuments", "PresetRecord_Id", "dbo.XM60PresetRecord");
            DropIndex("dbo.TestDocuments", new[] { "DatumRecord_Id" });
            DropIndex("dbo.TestDocuments", new[] { "PresetRecord_Id" });
            // The new table is keyed by a Guid, and every measurement column is non-nullable.
            CreateTable(
                "dbo.XM60AlignmentRecord",
                c => new
                    {
                        Id = c.Guid(nullable: false, identity: true),
                        Iterations = c.Int(nullable: false),
                        X = c.Double(nullable: false),
                        Y = c.Double(nullable: false),
                        Z = c.Double(nullable: false),
                        Ez = c.Double(nullable: false),
                        IterationsRequired = c.Int(nullable: false),
                        PreCalibrationMaximumError = c.Double(nullable: false),
                        PostCalibrationMaximumError = c.Double(nullable: false),
                    })
                .PrimaryKey(t => t.Id);
            
            AddColumn("dbo.TestDocuments", "OrientationRecord", c => c.String());
            // The key is a nullable Guid, so existing TestDocuments rows stay valid with no
            // alignment record. The index is created before the foreign key that uses the column.
            AddColumn("dbo.TestDocuments", "AlignmentRecord_Id", c => c.Guid());
            CreateIndex("dbo.TestDocuments", "AlignmentRecord_Id");
            AddForeignKey("dbo.TestDocuments", "AlignmentRecord_Id", "dbo.XM60AlignmentRecord", "Id");
            DropColumn("dbo.TestDocuments", "DatumRecord_Id");
            DropColumn("dbo.TestDocuments", "PresetRecord_Id");
            // These tables can be dropped only now, after the keys that referenced them were
            // removed above.
            DropTable("dbo.DatumRecords");
            DropTable("dbo.XM60PresetRecord");
        }
        
        public override void Down()
        {
            // The old tables are recreated first so that the foreign keys added at the end have
            // targets.
            CreateTable(
                "dbo.XM60PresetRecord",
                c => new
                    {
                        Id = c.Guid(nullable: false, identity: true),
                        X = c.Double(nullable: false),
                        Iterations = c.Int(nullable: false),
                        Y = c.Double(nullable: false),
                        Z = c.Double(nullable: false),
                        Ex = c.Double(nullable: false),
                        Ey = c.Double(nullable: false),
                        Ez = c.Double(nullable: false),
                        PreCalibrationMaximumError = c.Double(nullable: false),
                        PostCalibrationMaximumError = c.Double(nullable: false),
                        IterationsRequired = c.Int(nullable: false),
                        OrientationId = c.String(),
                        TeachAngleUsed = c.Double(nullable: false),
                    })
                .PrimaryKey(t => t.Id);
            
            CreateTable(
                "dbo.DatumRecords",
                c => new
                    {
                        Id = c.Guid(nullable: false, identity: true),
                        DateTime = c.DateTime(nullable: false),
                        LengthDatum = c.Double(nullable: false),
                        StylusForceAdjust = c.Double(nullable: false),
                    })
                .PrimaryKey(t => t.Id);
            
            // The re-added key columns are nullable and start empty, so earlier links are not
            // restored.
            AddColumn("dbo.TestDocuments", "PresetRecord_Id", c => c.Guid());
            AddColumn("dbo.TestDocuments", "DatumRecord_Id", c => c.Guid());
            // The constraint is dropped before the index and the column, mirroring the order in
            // Up.
            DropForeignKey("dbo.TestDocuments", "AlignmentRecord_Id", "dbo.XM60AlignmentRecord");
            DropIndex("dbo.TestDocuments", new[] { "AlignmentRecord_Id" });
            DropColumn("dbo.TestDocuments", "AlignmentRecord_Id");
            DropColumn("dbo.TestDocuments", "OrientationRecord");
            DropTable("dbo.XM60AlignmentRecord");
            CreateIndex("dbo.TestDocuments", "PresetRecord_Id");
            CreateIndex("dbo.TestDocuments", "DatumRecord_Id");
            // The old foreign keys are restored last, once both target tables and their indexes
            // exist.
            AddForeignKey("dbo.TestDocuments", "PresetRecord_Id", "dbo.XM60PresetRecord", "Id");
            AddForeignKey("dbo.TestDocuments", "DatumRecord_Id", "dbo.DatumRecords", "Id");
        }
    }
}
