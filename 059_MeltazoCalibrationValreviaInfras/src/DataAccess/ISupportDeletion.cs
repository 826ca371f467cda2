/*
 * Generic delete and restore of an entity, each returning a success flag.
 */
namespace Meltazo.Calibration.Valrevia.Infrastructure.DataAccess
{
    public interface ISupportDeletion<T>
    {
        bool Delete(T entity);

        bool Restore(T entity);
    }
}
