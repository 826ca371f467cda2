/*
 * Rewrites stored product names in DeviceRecords into the hyphenated form.
 */
namespace Meltazo.Calibration.Jalvifen.Migrations
{
    using System.Data.Entity.Migrations;
    
    public partial class UpdateDeviceNameFormat : DbMigration
    {
        /// <summary>
        /// Each UPDATE matches only the exact old string, so other spellings stay as they are.
        /// </summary>
        public override void Up()
        {
            Sql(@"UPDATE dbo.DeviceRecords
                    SET Product = 'XL-80'
                    WHERE Product = 'XL80'");

            Sql(@"UPDATE dbo.DeviceRecords
                    SET Product = 'XC-80'
                    WHERE Product = 'XC80'");
        }
        
        /// <summary>
        /// Down is empty, so a rollback keeps the hyphenated names.
        /// </summary>
        public override void Down()
        {
        }
    }
}
