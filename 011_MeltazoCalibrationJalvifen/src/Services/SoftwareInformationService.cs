/*
 * Reports the application's product name, publisher and version by reading them from
 * AssemblyCustomAttributes.Application on each property access; the instance stores nothing.
 */
using System;

namespace Meltazo.Calibration.Jalvifen.Services
{
    public class SoftwareInformationService : ISoftwareInformationService
    {
        public SoftwareInformationService()
        {
        }

        public string Name
        {
            get
            {
                return AssemblyCustomAttributes.Application.AssemblyProduct;
            }
        }

        public string Publisher
        {
            get
            {
                return AssemblyCustomAttributes.Application.AssemblyCompany;
            }
        }

        public Version Version
        {
            get
            {
                return AssemblyCustomAttributes.Application.AssemblyVersion;
            }
        }
    }
}
