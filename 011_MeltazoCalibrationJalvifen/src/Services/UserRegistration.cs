using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Xml;
using System.Xml.Serialization;

namespace Meltazo.Calibration.Jalvifen.Services
{
    /// <summary>
    /// Class representing a user registration.
    /// </summary>
    public class UserRegistration
    {
        /// <summary>
        /// Gets or sets the email address.
        /// </summary>
        public string EmailAddress { get; set; }

        /// <summary>
        /// Gets or sets the company.
        /// </summary>
        public string Company { get; set; }

        /// <summary>
        /// Gets or sets the country.
        /// </summary>
        public string Country { get; set; }

        /// <summary>
        /// Gets or sets the name.
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether the system should transmit usage data.
        /// </summary>
        [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Programme")]
        public bool MeltazoImprovementProgrammeOptIn { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether the user has accepted to receive marketing emails.
        /// </summary>
        public bool MarketingAccepted { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="UserRegistration"/> class.
        /// </summary>
        public UserRegistration()
        {
            // All strings start empty, not null, so serialization writes every element.
            EmailAddress = string.Empty;
            Company = string.Empty;
            Country = string.Empty;
            Name = string.Empty;
            MeltazoImprovementProgrammeOptIn = false;
            MarketingAccepted = false;
        }

        /// <summary>
        /// Serialize details of given object 
        /// </summary>
        /// <param name="toSerialize">Test data I/p</param>
        /// <returns>Returns string containing the xml data.</returns>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public static string SerializeObject(UserRegistration toSerialize)
        {
            // The runtime type is used, so a derived instance serializes with its own members.
            Guard.ArgumentNotNull(toSerialize, "toSerialize");
            XmlSerializer xmlSerializer = new XmlSerializer(toSerialize.GetType());
            // InvariantCulture keeps the formatting of the output the same whatever the current
            // culture is.
            using (StringWriter textWriter = new StringWriter(CultureInfo.InvariantCulture))
            {
                xmlSerializer.Serialize(textWriter, toSerialize);
                return textWriter.ToString();
            }
        }

        /// <summary>
        /// Deserialize the string reader to object type
        /// </summary>
        /// <param name="toDeserialize">String data to deserialize</param>
        /// <returns>UserRegistration Deserialized data.</returns>
        public static UserRegistration DeserializeObject(string toDeserialize)
        {
            XmlSerializer xmlSerializer = new XmlSerializer(typeof(UserRegistration));
            // DTDs are prohibited and there is no resolver, so entities in the stored XML are
            // never expanded or fetched.
            var settings = new XmlReaderSettings { DtdProcessing = DtdProcessing.Prohibit, XmlResolver = null };
            using (StringReader textReader = new StringReader(toDeserialize))
            using (XmlReader xmlReader = XmlReader.Create(textReader, settings))
            {
                // A null input makes StringReader throw. A root element of a different type throws
                // InvalidOperationException rather than returning null.
                UserRegistration userRegistration = xmlSerializer.Deserialize(xmlReader) as UserRegistration;
                return userRegistration;
            }
        }
    }
}
