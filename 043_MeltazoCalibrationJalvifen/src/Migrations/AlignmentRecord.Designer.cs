namespace Meltazo.Calibration.Jalvifen.Migrations
{
    using System.CodeDom.Compiler;
    using System.Data.Entity.Migrations;
    using System.Data.Entity.Migrations.Builders;
    using System.Data.Entity.Migrations.Infrastructure;
    using System.Resources;
    
    [GeneratedCode("EntityFramework.Migrations", "6.1.3-40302")]
    public sealed partial class AlignmentRecord : IMigrationMetadata
    {
        private readonly ResourceManager Resources = new ResourceManager(typeof(AlignmentRecord));
        string IMigrationMetadata.Id
        {
            get { return "201608041325429_AlignmentRecord"; }
        }
        
        string IMigrationMetadata.Source
        {
            get { return null; }
        }
        
        string IMigrationMetadata.Target
        {
            get { return Resources.GetString("Target"); }
        }
    }
}
