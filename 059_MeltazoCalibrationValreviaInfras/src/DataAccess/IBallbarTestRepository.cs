/*
 * Contract for reading ballbar tests: all headers, the latest test, or one test by a numeric long
 * id. It also carries a settable unit service.
 */
using System.Collections.Generic;
using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.Infrastructure.DataAccess
{
    public interface IBallbarTestRepository
    {
        IUnitService UnitService { get; set; }

        IList<ITest> GetAllHeaders();

        ITest GetLatestTest();

        ITest GetSelectedTest(long testId);
    }
}
