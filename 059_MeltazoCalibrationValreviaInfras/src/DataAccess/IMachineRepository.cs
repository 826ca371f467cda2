/*
 * Contract for adding and reading machine records and for reading and updating each machine's test
 * session catalogue. GetMachine takes an untyped id, while catalogue lookup takes a Guid.
 */
using System;
using System.Collections.Generic;
using Meltazo.Calibration.Valrevia.Model.Machine;
using Meltazo.Calibration.Valrevia.Model.Session;

namespace Meltazo.Calibration.Valrevia.Infrastructure.DataAccess
{
    public interface IMachineRepository
    {
        void Add(MachineInfo machine);

        IList<MachineInfo> GetAllMachines();

        MachineInfo GetFirstMachine();

        MachineInfo GetMachine(object machineId);

        TestSessionCatalogue GetSessionCatalogue(Guid machineId);

        void UpdateSessionCatalogue(TestSessionCatalogue catalogue);
    }
}
