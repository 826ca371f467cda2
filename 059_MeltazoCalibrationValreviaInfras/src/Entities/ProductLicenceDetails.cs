namespace Meltazo.Calibration.Valrevia.Infrastructure.Entities
{
    using System;
    using System.Text;

    /// <summary>
    /// This is Entity class defined for storing License details send by Activation service.
    /// </summary>
    public class ProductLicenceDetails
    {
        /// <summary>
        /// Gets or sets name of the product
        /// </summary>
        public string ProductName { get; set; }

        /// <summary>
        /// Gets or sets entitlementId from the user.
        /// </summary>
        public string EntitlementId { get; set; }

        /// <summary>
        /// Gets or sets the fullfilment id associated with the entitlement id.
        /// </summary>
        public string FullfilmentId { get; set; }

        /// <summary>
        /// Gets or sets the activation date.
        /// </summary>
        public DateTime ActivationDate { get; set; }

        /// <summary>
        /// Gets or sets the expiry date.
        /// </summary>
        public DateTime? ExpiryDate { get; set; }

        /// <summary>
        /// Gets or sets the value determine whether license is permanent or evaluation.
        /// </summary>
        public bool IsPermanent { get; set; }

        /// <summary>
        /// Gets the version associated with the License
        /// </summary>
        public double Version
        {
            get
            {
                // Some times there may be exceptions over here, ignore exception and return zero.
                try
                {
                    string[] nameValuePairs = this.ProductName.Trim().Split(';');

                    // One of the name value pairs must start with the string "Version".
                    foreach (string nameValuePair in nameValuePairs)
                    {
                        string[] splitNameValue = nameValuePair.Split('=');
                        if (splitNameValue.Length == 2)
                        {
                            if (splitNameValue[0].Equals("Version", StringComparison.OrdinalIgnoreCase))
                            {
                                double version;
                                double.TryParse(splitNameValue[1], out version);
                                return version;
                            }
                        }
                    }
                }
                catch (Exception)
                {
                }

                return 0;
            }
        }

        /// <summary>
        /// Gets or sets product description.
        /// </summary>
        public string Description { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether flag to determine whether the feature is activated or not.
        /// </summary>
        /// <value>
        /// True if activated, otherwise false.
        /// </value>
        public bool IsActivated { get; set; }

        /// <summary>
        /// String representation of the class object
        /// </summary>
        /// <returns>String representation of the object</returns>
        public override string ToString()
        {
            StringBuilder strBuilder = new StringBuilder();
            strBuilder.Append("Product: " + this.ProductName);
            strBuilder.Append("EntitlementId: " + this.EntitlementId);
            strBuilder.Append("FullfilmentId: " + this.FullfilmentId);
            strBuilder.Append("ActivationDate: " + this.ActivationDate);
            strBuilder.Append("ExpiryDate: " + this.ExpiryDate);
            strBuilder.Append("IsPermanent: " + this.IsPermanent.ToString());
            strBuilder.Append("IsActivated: " + this.IsActivated.ToString());
            return strBuilder.ToString();
        }
    }
}
