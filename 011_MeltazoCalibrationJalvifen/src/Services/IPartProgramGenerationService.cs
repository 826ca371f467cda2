namespace Meltazo.Calibration.Jalvifen.Services
{
    /// <summary>
    /// Description of IPartProgramGenerationService.
    /// </summary>
    public interface IPartProgramGenerationService
    {
        /// <summary>
        /// Gets or sets the ID of the currently selected program
        /// </summary>
        string ProgramId { get; set; }

        /// <summary>
        /// Gets or sets the name of the currently selected controller
        /// </summary>
        string ControllerName { get; set; }

        /// <summary>
        /// Gets or sets the feedrate
        /// </summary>
        int Feedrate { get; set; }

        /// <summary>
        /// Gets or sets the dwell overriden value 
        /// </summary>
        double OverrideDwell { get; set; }

        /// <summary>
        /// Asynchronous call to set the part program translate by triggering the dynamic link library and populating the controller list
        /// </summary>
        void Generate();
    }
}
