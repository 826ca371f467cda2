namespace Meltazo.Calibration.Valrevia.Infrastructure.Services
{
    using System;
    using System.IO;
    using Meltazo.Calibration.Valrevia.Infrastructure.Entities;

    /// <summary>
    /// The product licence service. Activation goes through the outside licence server, which is
    /// not to be had: <see cref="Details"/> stays empty (not activated). A feature's certificate is
    /// the licence file "&lt;feature&gt;.lic" beside the program, decrypted by <see cref="PropertyList"/>;
    /// one that is missing, not valid or expired is refused.
    /// </summary>
    public sealed class InfrastructureService
    {
        private static readonly InfrastructureService SingleInstance = new InfrastructureService();

        private InfrastructureService()
        {
        }

        public static InfrastructureService Instance
        {
            get { return SingleInstance; }
        }

        /// <summary>Gets the activated licence details; null while the product is not activated.</summary>
        public ProductLicenceDetails Details { get; private set; }

        /// <summary>
        /// Gets the valid certificate of a licensed feature.
        /// </summary>
        /// <exception cref="UnauthorizedAccessException">No valid licence for the feature.</exception>
        public PropertyList GetCertificate(string featureName)
        {
            string file = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, featureName + ".lic");
            if (File.Exists(file))
            {
                var certificate = new PropertyList(File.ReadAllBytes(file));
                if (certificate.State == "Valid" && (certificate.Date == null || certificate.Date.Value > DateTime.Now))
                {
                    return certificate;
                }
            }

            throw new UnauthorizedAccessException("No valid licence for " + featureName);
        }
    }
}
