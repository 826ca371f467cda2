namespace Meltazo.Calibration.Valrevia.LorveVik.Interface
{
    using System;
    using System.Threading.Tasks;
    using Meltazo.Calibration.Valrevia.LorveVik.Models;

    public interface ITestDocumentRepository
    {
        /// <summary>
        /// Saves a test document.
        /// </summary>
        /// <param name="machine">The machine.</param>
        /// <param name="document">The test document.</param>
        void SaveTest(MachineDefinition machine, TestDocument document);

        /// <summary>
        /// Saves the test asynchronous
        /// </summary>
        Task<Guid> SaveTestAsync(MachineDefinition machine, TestDocument document);
    }
}
