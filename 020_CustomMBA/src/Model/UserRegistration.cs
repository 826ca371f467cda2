/*
 * Holds a user's registration details and converts them to and from XML text with XmlSerializer.
 * The constructor starts the strings empty, the opt-in undecided (null) and marketing declined.
 * SerializeObject and DeserializeObject are meant to round-trip through each other.
 */
using System;
using System.Globalization;
using System.IO;
using System.Xml.Serialization;

namespace CustomMBA.Model
{
    public class UserRegistration
    {
        public UserRegistration()
        {
            EmailAddress = String.Empty;
            Company = String.Empty;
            Country = String.Empty;
            Name = String.Empty;
            MeltazoImprovementProgrammeOptIn = null;
            MarketingAccepted = false;
        }

        public string EmailAddress { get; set; }

        public string Company { get; set; }
        
        public string Country { get; set; }

        public string Name { get; set; }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Programme")]
        public bool? MeltazoImprovementProgrammeOptIn { get; set; }

        public bool MarketingAccepted { get; set; }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public static string SerializeObject(UserRegistration toSerialize)
        {
            // A null argument yields an empty string instead of throwing.
            if(toSerialize != null)
            {
                // Uses the runtime type, so a derived instance is serialized with its own members.
                XmlSerializer xmlSerializer = new XmlSerializer(toSerialize.GetType());
                // The invariant culture is the writer's format provider, so the output does not
                // follow the machine's locale.
                using (StringWriter textWriter = new StringWriter(CultureInfo.InvariantCulture))
                {
                    xmlSerializer.Serialize(textWriter, toSerialize);
                    return textWriter.ToString();
                }
            }
            else
            {
                return string.Empty;
            }
        }

        public static UserRegistration DeserializeObject(string toDeserialize)
        {
            // An empty string, such as the one SerializeObject returns for null, is not valid XML
            // and makes Deserialize throw.
            XmlSerializer xmlSerializer = new XmlSerializer(typeof(UserRegistration));
            using (StringReader textReader = new StringReader(toDeserialize))
            {
                // The as cast gives null rather than an exception if the result is not a
                // UserRegistration.
                return xmlSerializer.Deserialize(textReader) as UserRegistration;
            }
        }
    }
}
