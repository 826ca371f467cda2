/*
 * Implements the machine repository with hard-coded machine info instead of reading any store, so
 * every lookup yields the same record.
 */
using System.Collections.Generic;
using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;
using Meltazo.Calibration.Valrevia.Model.Machine;

namespace Meltazo.Calibration.Valrevia.Persistence.Repositories
{
    /// <summary>
    /// A stand-in machine repository that supplies a single dummy machine.
    /// </summary>
    public class JalvifenMachineRepository : IMachineRepository
    {
        /// <summary>
        /// The machineId argument is ignored; each call builds a new MachineInfo with the same
        /// three values.
        /// </summary>
        public MachineInfo GetMachine(object machineId)
        {
            return new MachineInfo("Dummy machine", "A12345", "Narnia");
        }

        public IList<MachineInfo> GetAllMachines()
        {
            var machineInfo = new MachineInfo("Dummy machine", "A12345", "Narnia");

            // The list always holds exactly one entry, a fresh instance separate from any
            // GetMachine result.
            return new List<MachineInfo> { machineInfo };
        }
    }
}
