/*
 * Encrypts a byte array into a file, and decrypts a file back to text, using DES with a fixed
 * eight-byte key and IV held in the instance. The constructor turns the key bytes into an ASCII
 * string. Both methods turn that string back into bytes, so the same key and IV apply in both
 * directions and a file written by Transform can be read by TransformInv. Both methods catch
 * cryptographic errors without rethrowing them.
 */
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace Meltazo.Calibration.Valrevia.LorveVik.Data
{
    public class MetadataGenerator
    {
        // --- Private Member Variables ---
        private readonly string obfuscationKey;

        // 8 character string
        private readonly byte[] obfuscationKeyBytes = { 0x01, 0x02, 0x03, 0x04, 0x05, 0x06, 0x07, 0x08 };

        private readonly byte[] obfuscationKeyIV = { 0xC2, 0x19, 0xCF, 0xF8, 0xD7, 0xA5, 0x64, 0xC0, }; //eightbytes

        public MetadataGenerator()
        {
            // The key string is built once per instance; both Transform and TransformInv depend on
            // it being set.
            this.obfuscationKey = this.GenerateKey();
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times")]
        public string TransformInv(string transformed)
        {
            string data = string.Empty;

            try
            {
                DESCryptoServiceProvider cryptoProvider = new DESCryptoServiceProvider();
                cryptoProvider.Key = Encoding.ASCII.GetBytes(this.obfuscationKey);
                cryptoProvider.IV = this.obfuscationKeyIV;

                FileStream fileStream = new FileStream(transformed, FileMode.Open, FileAccess.Read);
                ICryptoTransform decryptorTransform = cryptoProvider.CreateDecryptor();
                CryptoStream cryptoStream = new CryptoStream(fileStream, decryptorTransform, CryptoStreamMode.Read);

                 data = (new StreamReader(cryptoStream)).ReadToEnd();
                cryptoStream.Close();
                fileStream.Close();
            }
            catch (CryptographicException)
            {
            }
            return data;
        }
        
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times")]
        public void Transform(byte[] bytearrayinput, string transformed)
        {
            try
            {
                using (FileStream fileStream = new FileStream(transformed, FileMode.Create, FileAccess.Write))
                {
                    DESCryptoServiceProvider cryptoProvider = new DESCryptoServiceProvider();
                    cryptoProvider.Key = Encoding.ASCII.GetBytes(this.obfuscationKey);
                    cryptoProvider.IV = this.obfuscationKeyIV;

                    ICryptoTransform encryptorTransform = cryptoProvider.CreateEncryptor();
                    CryptoStream cryptoStream = new CryptoStream(fileStream, encryptorTransform, CryptoStreamMode.Write);

                    cryptoStream.Write(bytearrayinput, 0, bytearrayinput.Length);
                    // Closing the crypto stream writes the final padded block to the file; without
                    // it the output would be cut short and could not be decrypted.
                    cryptoStream.Close();
                }
            }
            catch (CryptographicException)
            {
            }
        }

        private string GenerateKey()
        {
            return Encoding.ASCII.GetString(this.obfuscationKeyBytes);
        }
    }
}
