/*
 * Wraps the generated WCF client for the part-program generation service in a disposable object
 * that checks the Windows service state before each request. Create builds an instance whose
 * client is bound to a named endpoint configuration. Each public method queries the
 * PartProgramGenerationService status, forwards to the matching client operation when it is
 * Running, and otherwise throws InvalidOperationException. Dispose closes the channel, or aborts
 * it when faulted, at most once.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.ServiceProcess;
using Meltazo.Tamhini.Client.PartProgramService;

namespace Meltazo.Tamhini.Client
{
    public class TamhiniClient : IDisposable
    {
        private readonly CartoGenerateServiceClient m_client;
        private bool m_disposed;

        /// <summary>
        /// The constructor is private, so Create is the only way to get an instance.
        /// </summary>
        TamhiniClient()
        {
            // ClientBase reads the binding and address for this endpoint name from the application
            // configuration, so an entry with exactly this name must exist there.
            m_client = new CartoGenerateServiceClient("NetNamedPipeBinding_ICartoGenerateService");
        }


        public static TamhiniClient Create()
        {
            return new TamhiniClient();
        }

        public void Dispose()
        {
            Dispose(true);
            
            GC.SuppressFinalize(this);
        }
        
        
        public string GetInvalidControllersWarning()
        {
            ServiceController serviceController = new ServiceController("PartProgramGenerationService");

            // Any status other than Running, such as StartPending or Stopped, skips the call and
            // falls through to the throw.
            if (serviceController.Status == ServiceControllerStatus.Running)
            {
                return m_client.GetInvalidControllersWarning();
            }

            throw new InvalidOperationException("CARTO-Generate service is not running ");
        }

        public IList<string> FetchAvailableControllerNames()
        {
            ServiceController serviceController = new ServiceController("PartProgramGenerationService");

            if (serviceController.Status == ServiceControllerStatus.Running)
            {
                // Copies the returned array into a List so callers get an IList.
                return m_client.FetchAvailableControllerNames().ToList();
            }

            throw new InvalidOperationException("CARTO-Generate service is not running ");
        }


        public string GenerateIntermediateCode(WcfPartProgramInput input)
        {
            ServiceController serviceController = new ServiceController("PartProgramGenerationService");

            if (serviceController.Status == ServiceControllerStatus.Running)
            {
                return m_client.GenerateIntermediateCode(input);
            }

            throw new InvalidOperationException("CARTO-Generate service is not running ");
        }

        public string GeneratePartProgram(WcfPartProgramInput input, string controllerName)
        {
            ServiceController serviceController = new ServiceController("PartProgramGenerationService");

            if (serviceController.Status == ServiceControllerStatus.Running)
            {
                return m_client.GeneratePartProgram(input, controllerName);
            }

            throw new InvalidOperationException("CARTO-Generate service is not running ");
        }

        public WcfControllerDefinition GetControllerDefinition(string controllerName)
        {
            ServiceController serviceController = new ServiceController("PartProgramGenerationService");

            if (serviceController.Status == ServiceControllerStatus.Running)
            {
                return m_client.GetControllerDefinition(controllerName);
            }

            throw new InvalidOperationException("CARTO-Generate service is not running ");
        }

        public string TranslateIntermediateCode(string intermediateCode, string controllerName)
        {
            ServiceController serviceController = new ServiceController("PartProgramGenerationService");

            if (serviceController.Status == ServiceControllerStatus.Running)
            {
                return m_client.TranslateIntermediateCode(intermediateCode, controllerName);
            }

            throw new InvalidOperationException("CARTO-Generate service is not running ");
        }



        /// <summary>
        /// Sets m_disposed before checking disposing, so a second call returns at once whichever
        /// argument it passes.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (m_disposed)
            {
                return;
            }

            m_disposed = true;

            // With disposing false, the client is left untouched because it is a managed object.
            if (!disposing)
            {
                return;
            }

            // Calling Close on a faulted WCF channel throws, so a faulted client is aborted
            // instead of closed gracefully.
            if (m_client.State == System.ServiceModel.CommunicationState.Faulted)
            {
                m_client.Abort();
            }
            else
            {
                m_client.Close();
            }
        }
    }
}
