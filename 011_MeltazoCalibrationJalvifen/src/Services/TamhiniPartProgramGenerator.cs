using System;
using System.Collections.Generic;
using Meltazo.Tamhini.Client;
using Meltazo.Tamhini.Client.PartProgramService;

namespace Meltazo.Calibration.Jalvifen.Services
{
    /// <summary>
    /// Class representing a part program generator using tamini.
    /// </summary>
    public class TamhiniPartProgramGenerator : IPartProgramGenerator, IDisposable
    {
        /// <summary>
        /// Tamhini client for generating part programs and getting available controllers.
        /// </summary>
        private TamhiniClient m_client;

        /// <summary>
        /// Default constructor. Creates the tamhini client.
        /// </summary>
        public TamhiniPartProgramGenerator()
        {
            // The client is created once per generator, and every call below is forwarded to it
            // until Dispose releases it.
            m_client = TamhiniClient.Create();
        }

        /// <summary>
        /// Gets the available controllers.
        /// </summary>
        /// <returns>A list of available controllers</returns>
        public IList<string> FetchAvailableControllerNames
        {
            get
            {
                // Each read of this property calls the client again, so it should not be read
                // inside a loop.
                return m_client.FetchAvailableControllerNames();
            }
        }

        /// <summary>
        /// Generates a part program intermediate code given the input and controller name.
        /// </summary>
        /// <param name="input">User input required for part program generation</param>
        /// <returns>A clean part program intermediate code.</returns>
        public string GenerateIntermediateCode(WcfPartProgramInput input)
        {
            return m_client.GenerateIntermediateCode(input);
        }

        /// <summary>
        /// Generates a part program given the input and controller name.
        /// </summary>
        /// <param name="input">User input required for part program generation</param>
        /// <param name="controllerName">Name of the controller</param>
        /// <returns>A clean part program.</returns>
        public string GeneratePartProgram(WcfPartProgramInput input, string controllerName)
        {
            return m_client.GeneratePartProgram(input, controllerName);
        }

        /// <summary>
        /// Gets a controller definition based on a controller name.
        /// </summary>
        /// <param name="controllerName">Name of the controller</param>
        /// <returns>Controller definition</returns>
        public WcfControllerDefinition GetControllerDefinition(string controllerName)
        {
            return m_client.GetControllerDefinition(controllerName);
        }

        /// <summary>
        /// Gets the warning related to invalid controllers.
        /// </summary>
        /// <returns>The warning message. Null if no warnings.</returns>
        public string GetInvalidControllersWarning
        {
            get
            {
                // Each read calls the client again, and the returned value can be null when there
                // are no warnings.
                return m_client.GetInvalidControllersWarning();
            }
        }

        /// <summary>
        /// Converts a clean part program intermediate code to controller specific format for a given controller.
        /// </summary>
        /// <param name="intermediateCode">Clean part program intermediate code</param>
        /// <param name="controllerName">Name of the controller</param>
        /// <returns>Formatted part program specific for the given controller.</returns>
        public string TranslateIntermediateCode(string intermediateCode, string controllerName)
        {
            return m_client.TranslateIntermediateCode(intermediateCode, controllerName);
        }

        private bool disposed;

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// The disposed flag makes repeated calls do nothing, so the client is released at most
        /// once.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!disposed)
            {
                disposed = true;
                // Only an explicit Dispose releases the client. A call with false, as a finalizer
                // would make, leaves it alone.
                if (disposing)
                {
                    if (m_client != null)
                    {
                        m_client.Dispose();
                    }
                }
            }
        }
    }
}
