namespace Meltazo.Calibration.Jalvifen.Services
{
    using System;
    using System.Collections.Generic;
    using System.Net.NetworkInformation;
    using Meltazo.Tamhini.Client.PartProgramService;

    /// <summary>
    /// Description of IPartProgramGenerator.
    /// </summary>
    public interface IPartProgramGenerator : IDisposable
    {
        /// <summary>
        /// Gets the controller names from the Dll
        /// </summary>
        IList<string> FetchAvailableControllerNames { get; }

        /// <summary>
        /// Returns the intermediate code representation for the part program, for the given wcf part program input
        /// </summary>
        /// <param name="input">The wcf part program input that specifies the probing process to be used during the machining process</param>
        /// <returns>Intermediate code as a string</returns>
        string GenerateIntermediateCode(WcfPartProgramInput input);

        /// <summary>
        /// Returns the part program post processed for a specified controller from the given wcf part program input
        /// </summary>
        /// <param name="input">The wcf part program input that specifies the probing process to be used during the machining process</param>
        /// <param name="controllerName">The name of the controller used for the post-processing</param>
        /// <returns>Post processed part program as a string</returns>
        string GeneratePartProgram(WcfPartProgramInput input, string controllerName);

        /// <summary>
        /// Returns the definition of the named controller
        /// </summary>
        /// <param name="controllerName">The name of the controller</param>
        /// <returns>The controller definition</returns>
        WcfControllerDefinition GetControllerDefinition(string controllerName);

        /// <summary>
        /// Returns the warning message for any controllers have been invalid during FetchAvailableController from the dll
        /// </summary>
        string GetInvalidControllersWarning { get; }

        /// <summary>
        /// Returns the part program for a controller from the given intermediate code
        /// </summary>
        /// <param name="intermediateCode">The intermediate code that specifies the part program</param>
        /// <param name="controllerName">The name of the controller used for the post-processing</param>
        /// <returns>Part program as a string</returns>
        string TranslateIntermediateCode(string intermediateCode, string controllerName);
    }
}
