/*
 * Adds a DatumRecords table and gives each TestDocuments row an optional link to one datum record;
 * Down removes both.
 */
namespace Meltazo.Calibration.Jalvifen.Migrations
{
    using System;
    using System.Data.Entity.Migrations;
    
    public partial class DatumRecordAdded : DbMigration
    {
        public override void Up()
        {
            CreateTable(
                "dbo.DatumRecords",
                c => new
                    {
                        Id = c.Guid(nullable: false),
                        StartDate = c.DateTime(nullable: false),
                        DatumPositionX = c.Double(nullable: false),
                        DatumPositionY = c.Double(nullable: false),
                    })
                .PrimaryKey(t => t.Id);
            
            // The column is a nullable Guid, so existing test documents stay valid without a datum
            // record.
            AddColumn("dbo.TestDocuments", "DatumRecord_Id", c => c.Guid());
            CreateIndex("dbo.TestDocuments", "DatumRecord_Id");
            AddForeignKey("dbo.TestDocuments", "DatumRecord_Id", "dbo.DatumRecords", "Id");
        }
        
        public override void Down()
        {
            // Steps run in the reverse order of Up, because the foreign key must be removed before
            // its index, column and target table can be dropped.
            DropForeignKey("dbo.TestDocuments", "DatumRecord_Id", "dbo.DatumRecords");
            DropIndex("dbo.TestDocuments", new[] { "DatumRecord_Id" });
            DropColumn("dbo.TestDocuments", "DatumRecord_Id");
            DropTable("dbo.DatumRecords");
        }
    }
}
