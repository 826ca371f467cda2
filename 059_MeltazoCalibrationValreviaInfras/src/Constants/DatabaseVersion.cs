/*
 * Repository implementations named by their dotted, namespace-qualified class names and kept as
 * string constants so they can be stored or compared as text. LatestRepository and
 * MongoDBRepository hold the identical string.
 */
namespace Meltazo.Calibration.Valrevia.Infrastructure.Constants
{
    public class DatabaseVersion
    {
        public const string FileTestRepository = "Meltazo.Calibration.Valrevia.Persistence.FileTestRepository";

        public const string BasicRepository = "Meltazo.Calibration.Valrevia.Persistence.Repositories.CartoTestRepository";

        public const string HaresnapeRepository = "Meltazo.Calibration.Valrevia.Persistence.Repositories.HaresnapeTestRepository";

        public const string MongoDBRepository = "Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.MongoRepository";

        public const string LatestRepository = "Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.MongoRepository";

        public const string PreviousRepository = "Meltazo.Calibration.Valrevia.Persistence.Repositories.V1_2.TestRepository";

    }
}
