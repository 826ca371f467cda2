/*
 * Contract for one migration step: an integer Version and an async Up.
 */
namespace MongoMigrate.MongoMigrations
{
    using System.Threading.Tasks;

    public interface IMongoMigrate
    {
        int Version { get; }

        Task Up();
    }
}
