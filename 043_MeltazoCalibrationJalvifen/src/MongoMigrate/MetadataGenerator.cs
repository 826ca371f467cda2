namespace MongoMigrate
{
    using System.IO;
    using System.Security.Cryptography;
    using System.Text;

    /// <summary>
    /// Obfuscates sensitive data using DES encryption/decryption.
    /// </summary>
    /// <remarks>
    /// This is in no way a secure encryption algorithm, and is expected to be reverse-engineered in time.
    /// This class is meant to be a simple way to circumvent casual hex editor reading.
    /// </remarks>
    public class MetadataGenerator
    {
        /// <summary>
        /// 8-Byte Secret Key
        /// </summary>
        private readonly byte[] obfuscationKeyBytes = new byte[8] { 0x01, 0x02, 0x03, 0x04, 0x05, 0x06, 0x07, 0x08 };

        /// <summary>
        /// secret key in string representation, derived from the bytes
        /// </summary>
        private readonly string obfuscationKey;

        /// <summary>
        /// Initialisation Vector
        /// </summary>
        private readonly byte[] obfuscationKeyIV = new byte[8] { 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00 };

        /// <summary>
        /// Constructor for MetadataGenerator which initialises the obfuscation key
        /// </summary>
        public MetadataGenerator()
        {
            // The key string round-trips through ASCII, so the Key set from it matches these eight
            // bytes only while every byte stays below 0x80.
            this.obfuscationKey = GenerateKey();
        }

        /// <summary>
        /// Reads and decrypts the test data via the supplied transformed file.
        /// </summary>
        /// <param name="transformed">The Encrypted File.</param>
        /// <returns>The Decrypted and Deserialised Test Data JSON.</returns>
        [System.Diagnostics.CodeAnalysis.SuppressMessage(
            "Microsoft.Usage", "CA2202:Do not dispose objects multiple times")]
        public string TransformInv(string transformed)
        {
            // Stays empty when decryption throws, so callers get an empty string for a bad or
            // foreign file rather than an exception.
            string decryptedJson = string.Empty;

            try
            {
                // Encrypt and decrypt must use the same key and IV, or reading back fails with a
                // padding error that is swallowed below.
                var cryptic = new DESCryptoServiceProvider();
                cryptic.Key = Encoding.ASCII.GetBytes(this.obfuscationKey);
                cryptic.IV = this.obfuscationKeyIV;

                FileStream fs = new FileStream(transformed, FileMode.Open, FileAccess.Read);
                ICryptoTransform ict = cryptic.CreateDecryptor();
                CryptoStream cs = new CryptoStream(fs, ict, CryptoStreamMode.Read);

                var sr = new StreamReader(cs);
                decryptedJson = sr.ReadToEnd();

                // Closing the crypto stream also closes the file stream, so the second close
                // repeats it; this is why CA2202 is suppressed.
                cs.Close();
                fs.Close();
            }
            catch (CryptographicException)
            {
            }

            return decryptedJson;
        }

        /// <summary>
        /// Encrypts and writes the test data to the supplied transformed file.
        /// </summary>
        /// <param name="bytearrayinput">The test data in byte array form.</param>
        /// <param name="transformed">The Encrypted File.</param>
        [System.Diagnostics.CodeAnalysis.SuppressMessage(
            "Microsoft.Usage", "CA2202:Do not dispose objects multiple times")]
        public void Transform(byte[] bytearrayinput, string transformed)
        {
            // Only cryptographic errors are swallowed; file system errors such as a missing
            // directory still reach the caller.
            try
            {
                using (
                    var fs = new FileStream(transformed, FileMode.Create, FileAccess.Write))
                {
                    var dcsp = new DESCryptoServiceProvider { Key = Encoding.ASCII.GetBytes(this.obfuscationKey), IV = this.obfuscationKeyIV };
                    ICryptoTransform ict = dcsp.CreateEncryptor();
                    // The crypto stream must be closed before the file stream so the final padded
                    // block is flushed to disk.
                    var cs = new CryptoStream(fs, ict, CryptoStreamMode.Write);

                    cs.Write(bytearrayinput, 0, bytearrayinput.Length);
                    cs.Close();
                }
            }
            catch (CryptographicException)
            {
            }
        }

        /// <summary>
        /// Generates a new obfuscation key based on the 8 byte secret key
        /// </summary>
        /// <returns>The string version of the secret key</returns>
        private string GenerateKey()
        {
            return Encoding.ASCII.GetString(this.obfuscationKeyBytes);
        }
    }
}
