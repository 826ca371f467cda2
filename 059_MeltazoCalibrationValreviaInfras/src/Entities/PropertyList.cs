namespace Meltazo.Calibration.Valrevia.Infrastructure.Entities
{
    using System;
    using System.Globalization;
    using System.Security.Cryptography;
    using System.Text;

    /// <summary>
    /// This entity class stores the parameters related to the license to be validated.
    /// </summary>
    public sealed class PropertyList
    {
        /// <summary>
        /// String storing the license state.
        /// </summary>
        private string m_state;

        /// <summary>
        /// String storing the license version.
        /// </summary>
        private string m_version;

        /// <summary>
        /// String storing the feature name.
        /// </summary>
        private string m_featureName;

        /// <summary>
        /// Nullable DateTime object storing the expiration date.
        /// </summary>
        private DateTime? m_expDate;

        /// <summary>
        /// Initializes a new instance of the <see cref="PropertyList"/> class.
        /// </summary>
        /// <param name="data">Byte array containing the license details.</param>
        public PropertyList(byte[] data)
        {
            this.Parse(data);
        }

        /// <summary>
        /// Gets featureName of the license.
        /// </summary>
        public string FeatureName
        {
            get { return this.m_featureName; }
        }

        /// <summary>
        /// Gets the license version.
        /// </summary>
        public string Version
        {
            get { return this.m_version; }
        }

        /// <summary>
        /// Gets the state of license parsed.
        /// </summary>
        public string State
        {
            get { return this.m_state; }
        }

        /// <summary>
        /// Gets the expiry date of the license parsed.
        /// </summary>
        public DateTime? Date
        {
            get { return this.m_expDate; }
        }

        /// <summary>
        /// Parses the license details data.
        /// </summary>
        /// <param name="data">Array containing license details.</param>
        private void Parse(byte[] data)
        {
            this.m_state = string.Empty;
            this.m_featureName = "XCal";

            UnicodeEncoding encoder = new UnicodeEncoding();

            // RSA provider xml key description.
            byte[] privateKey = encoder.GetBytes("<RSAKeyValue>RSA_PRIVATE_KEY_PLACEHOLDER</RSAKeyValue>");

            byte[] plainText = this.Transform(data, privateKey);

            if (plainText == null)
            {
                return;
            }

            string[] results = encoder.GetString(plainText).Split(new[] { "\r", "\n" }, StringSplitOptions.RemoveEmptyEntries);

            if (results.Length == 4)
            {
                this.m_featureName = results[0];
                this.m_version = results[1];

                DateTime expDate;
                if (DateTime.TryParseExact(results[2], "dd/MM/yyyy HH:mm:ss", new CultureInfo("en-US"), DateTimeStyles.AllowWhiteSpaces, out expDate))
                {
                    if (expDate.Hour == 0)
                    {
                        expDate = expDate.AddDays(1);
                    }

                    this.m_expDate = expDate;
                }

                string state = results[3];
                if (state.StartsWith("V") && state.EndsWith("1"))
                {
                    this.m_state = "Valid";
                }
            }
        }

        /// <summary>
        /// Transform method decrypts the license details provided as byte array.
        /// </summary>
        /// <param name="encrypted">Byte array containing the license details.</param>
        /// <param name="keyXml">Private key in XML form.</param>
        /// <returns>Byte array containing decrypted license details.</returns>
        private byte[] Transform(byte[] encrypted, byte[] keyXml)
        {
            UnicodeEncoding encoder = new UnicodeEncoding();
            try
            {
                byte[] plain;
                using (RSACryptoServiceProvider rsa = new RSACryptoServiceProvider(1024))
                {
                    rsa.FromXmlString(encoder.GetString(keyXml));
                    plain = rsa.Decrypt(encrypted, false);
                }

                return plain;
            }
            catch (Exception)
            {
                return null;
            }
        }
    }
}
