/*
 * Adds a nullable SerialNumber string column to MachineDefinitions on Up, and drops it, along with
 * any stored serial numbers, on Down.
 */
namespace Meltazo.Calibration.Jalvifen.Migrations
{
    using System;
    using System.Data.Entity.Migrations;
    
    public partial class SerialNumberAddedToMachineDefinition : DbMigration
    {
        public override void Up()
        {
            AddColumn("dbo.MachineDefinitions", "SerialNumber", c => c.String());
        }
        
        public override void Down()
        {
            DropColumn("dbo.MachineDefinitions", "SerialNumber");
        }
    }
}
