/*
 * Base protocol response that pairs a Tag with a responseNameType and formats the reply line.
 * Equality and hashing are based on the tag and the response name. getResponseString passes the
 * tag's string to the virtual getResponseStringT, which subclasses can override to produce other
 * reply formats.
 */
using System;
using System.Xml.Serialization;

namespace Vallerix.Cmm.Server.Interface
{
    /// <summary>
    /// XmlInclude lets XmlSerializer handle ErrorResponse and ControllerSendQueryResponse objects
    /// where a Response is declared.
    /// </summary>
    [Serializable()]
    [XmlInclude(typeof(ErrorResponse))]
    [XmlInclude(typeof(ControllerSendQueryResponse))]
    public class Response
    {
        private responseNameType responseName;

        // Equality comparison.
        public static bool operator == (Response a, Response b)
        {
            // Same instance or both null.
            if (Object.ReferenceEquals(a, b))
            {
                return true;
            }

            // If one is null, but not both, return false.
            if (((object)a == null) || ((object)b == null))
            {
                return false;
            }

            // Return true if the tags match and false otherwise.
            return a.tag == b.tag && a.getResponseName() == b.getResponseName();
        }

        public static bool operator !=(Response a, Response b)
        {
            return !(a == b);
        }

        public override bool Equals(object obj)
        {
             // Check for null.
            if (obj == null)
            {
                return false;
            }

            Response b = obj as Response;

            // Objects of another type are never equal.
            if ((object)b == null)
            {
                return false;
            }

            return tag == b.tag && getResponseName() == b.getResponseName();
        }

        public bool Equals(Response b)
        {
            // Check for null.
            if ((object)b == null)
            {
                return false;
            }

            // Check if the tags and names match.
            return tag == b.getTag() && getResponseName() == b.getResponseName();
        }

        // Hash function that returns the tag's number.
        public override int GetHashCode()
        {
            return tag.getTagNumber();
        }

        protected Tag tag = new Tag();

        // ResponseName
        public responseNameType ResponseName
        {
            get { return responseName; }
            set { responseName = value; }
        }

        public Tag Tag
        {
            get { return tag; }
            set { tag = value; }
        }

        public Response()
        {
        }

        /// <summary>
        /// Builds a new Tag from inTag's number and type instead of keeping inTag itself.
        /// </summary>
        public Response(Tag inTag, responseNameType inResponseName) : 
            this(inTag.getTagNumber(), inTag.getTagType(), inResponseName)
        {
        }

        public Response(int inTagNumber, tagIdType inTagType, responseNameType inResponseName)
        {
            tag = new Tag(inTagNumber, inTagType);
            responseName = inResponseName;
        }

        /// <summary>
        /// The finalizer disposes the tag, if any; Tag.Dispose releases nothing, so a Tag shared
        /// through the setter or getTag stays usable by another owner.
        /// </summary>
        ~Response()
        {
            if (tag != null)
                tag.Dispose();
            tag = null;
        }

        public void setResponseName(responseNameType inResponseName) { responseName = inResponseName; }

        public responseNameType getResponseName() { return responseName; }

        public Tag getTag() { return tag; }

        /// <summary>
        /// Enum.GetName returns null for a value that is not a defined member, so each of these
        /// overloads can return null.
        /// </summary>
        public static String getKeyString(otherKeyType key)
        {
            String keyName;

            keyName = Enum.GetName(typeof(otherKeyType), key);

            return keyName;
        }

        public static String getKeyString(coordSysType key)
        {
            String keyName;

            keyName = Enum.GetName(typeof(coordSysType), key);

            return keyName;
        }

        public static String getKeyString(changeToolActionType key)
        {
            String keyName;

            keyName = Enum.GetName(typeof(changeToolActionType), key);

            return keyName;
        }

        /// <summary>
        /// Requires a non-null tag. A null tag string results in a null response.
        /// </summary>
        public String getResponseString()
        {
            String tagString = tag.getTagString();
            return getResponseStringT(tagString);
        }

        /// <summary>
        /// Only Ack and Complete produce text here: the tag string, a space, then '&amp;' or '%'.
        /// Every other response name returns null unless a subclass overrides this method.
        /// </summary>
        protected virtual String getResponseStringT(String tagString)
        {
            String responseString = null;

            if (tagString != null)
            {
                switch (responseName)
                {
                    case responseNameType.Ack:
                        responseString = String.Format(System.Globalization.NumberFormatInfo.InvariantInfo, "{0} {1}", tagString, '&');
                        break;
                    case responseNameType.Complete:
                        responseString = String.Format(System.Globalization.NumberFormatInfo.InvariantInfo, "{0} {1}", tagString, '%');
                        break;
                }
            }

            return responseString;
        }
    }
}
