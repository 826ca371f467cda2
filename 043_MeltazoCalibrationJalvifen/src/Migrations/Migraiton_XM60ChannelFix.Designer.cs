namespace Meltazo.Calibration.Jalvifen.Migrations
{
    using System.CodeDom.Compiler;
    using System.Data.Entity.Migrations.Infrastructure;
    using System.Resources;
    
    [GeneratedCode("EntityFramework.Migrations", "6.1.3-40302")]
    public sealed partial class Migraiton_XM60ChannelFix : IMigrationMetadata
    {
        private readonly ResourceManager Resources = new ResourceManager(typeof(Migraiton_XM60ChannelFix));
        
        string IMigrationMetadata.Id
        {
            get { return "201603100925268_Migraiton_XM60ChannelFix"; }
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
