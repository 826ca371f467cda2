/*
 * Controls how the context's database is migrated: only explicit, code-based migrations are
 * applied, each database command may run for up to 600 seconds, and Seed adds no data afterward.
 */
using System.Diagnostics.CodeAnalysis;
using System.Data.Entity.Migrations;

namespace Meltazo.Calibration.Jalvifen.Migrations
{
    [SuppressMessage( "Microsoft.Naming", "CA1724:TypeNamesShouldNotMatchNamespaces" )]
    [SuppressMessage( "Microsoft.Performance", "CA1812:AvoidUninstantiatedInternalClasses" )]
    public sealed class Configuration : DbMigrationsConfiguration<Data.CartoDb>
    {
        public Configuration()
        {
            AutomaticMigrationsEnabled = false;
            CommandTimeout = 600;
        }

        protected override void Seed(Data.CartoDb context)
        {
        }
    }
}
