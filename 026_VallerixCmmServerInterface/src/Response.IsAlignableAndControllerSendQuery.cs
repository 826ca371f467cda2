/*
 * Defines two response messages and a list type that serializes to XML. Each response keeps its
 * payload and overrides getResponseStringT, which receives the already formatted tag and appends "
 * # " and the payload text. ListSerializable writes each item inside an "item" element using the
 * item's runtime type. When reading, it resolves an item's type from element names, so a list
 * typed by an interface or base class can hold subclasses.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.Globalization;

namespace Vallerix.Cmm.Server.Interface
{
	/// <summary>
	/// Constructor for Data Response XML Message.  Identifies Content and passes it back as an accepted response to a commanded query
	/// </summary>
    public class IsAlignableResponse : Response
    {
        /// <summary>
        /// Stays false when the one-argument constructor is used.
        /// </summary>
        private bool isAlignable;

        public IsAlignableResponse(int inTagNumber)
            : base(inTagNumber, tagIdType.CommandTag, responseNameType.DataIsAlignable)
        {
            // Construction
        }

        public IsAlignableResponse(int inTagNumber, bool inIsAlignable)
            : base(inTagNumber, tagIdType.CommandTag, responseNameType.DataIsAlignable) 
        {
            // Construction
            this.isAlignable = inIsAlignable;
        }

        ~IsAlignableResponse()
        {
            // Destruction
        }

        public void setIsAlignable(bool inIsAlignable)
        {
            this.isAlignable = inIsAlignable;
        }

        public bool getIsAlignable()
        {
            return this.isAlignable;
        }

        /// <summary>
        /// Formats with the invariant culture and writes the flag as 1 or 0. For a tag string T and
        /// a true flag, the result is "T # IsAlignable(1)".
        /// </summary>
        protected override string getResponseStringT(string tagString)
        {
            return String.Format(NumberFormatInfo.InvariantInfo, "{0} # IsAlignable({1:d})", tagString, this.isAlignable ? 1 : 0);
        }
    }

    public class ControllerSendQueryResponse : Response
    {
        /// <summary>
        /// The parameterless constructor leaves this null, so Props must be assigned before the
        /// response is formatted.
        /// </summary>
        private List<OneProperty> props;

        public ControllerSendQueryResponse()
        {
        }

        public ControllerSendQueryResponse(int inTagNumber, tagIdType inTagType)
            : base(inTagNumber, inTagType, responseNameType.DataControllerSendQuery)
        {
            // Construction
            this.props = new List<OneProperty>();
        }

        public ControllerSendQueryResponse(int inTagNumber, tagIdType inTagType, List<OneProperty> inProps)
            : base(inTagNumber, inTagType, responseNameType.DataControllerSendQuery) 
        {
            // Construction
            this.props = inProps;
        }

        ~ControllerSendQueryResponse()
        {
            // Destruction
            this.props = null;
        }

        public List<OneProperty> Props
        {
            get { return this.props; }
            set { this.props = value; }
        }

        /// <summary>
        /// Appends each property's DataToString in list order after "T # ". Two properties giving
        /// "X(1)" and "Y(2)" produce "T # X(1), Y(2)", while an empty list returns null instead of
        /// a string.
        /// </summary>
        protected override string getResponseStringT(string tagString)
        {
            bool isFollowingAllowed = false; // first property does not require a comma separation
            string responseString = string.Format(NumberFormatInfo.InvariantInfo, "{0} # ", tagString);
            if (this.props.Count > 0)
            {
                foreach (OneProperty oneProperty in this.props)
                {
                    if (isFollowingAllowed) responseString += ", "; // add comma and space, in preparation for adding next property
                    responseString += oneProperty.DataToString();
                    isFollowingAllowed = true; // comma is required from now on
                }
            }
            else responseString = null; // response is invalid without X y z information
            return responseString;
        }
    }

    /// <summary>
    /// WriteXml emits only the item elements. ReadXml consumes the wrapper element's own start and
    /// end tags, as the IXmlSerializable contract requires.
    /// </summary>
    public class ListSerializable<TValue> : List<TValue>, IXmlSerializable
    {
        #region IXmlSerializable Members

        public System.Xml.Schema.XmlSchema GetSchema()
        {
            return null;
        }

        public void ReadXml(System.Xml.XmlReader reader)
        {
            // An empty wrapper has no end tag, so after stepping past it the method returns and
            // leaves the list as it was.
            bool wasEmpty = reader.IsEmptyElement;
            reader.Read();
            if (wasEmpty)
                return;

            while (reader.NodeType != System.Xml.XmlNodeType.EndElement)
            {
                reader.ReadStartElement("item");

                // Determine type of item
                string item_namespace = reader.Name;
                reader.ReadStartElement(item_namespace);
                string item_type = reader.Name;

                // Deserialize item
                Type t = Type.GetType(item_namespace + "." + item_type);
                if (t == null)
                    t = typeof(TValue);
                XmlSerializer item_serializer = new XmlSerializer(t, new XmlRootAttribute() { ElementName = t.Name });
                TValue item = (TValue)item_serializer.Deserialize(reader);

                // End item + end item_namespace
                reader.ReadEndElement();
                reader.ReadEndElement();

                // Add item
                Add(item);

                // End item
                reader.ReadEndElement();
                reader.MoveToContent();
            }
            reader.ReadEndElement();
        }

        public void WriteXml(System.Xml.XmlWriter writer)
        {
            for (int i = 0; i < this.Count; ++i)
            {
                var value = this[i];
                writer.WriteStartElement("item");

                Type t = value.GetType();
                // Uses the runtime type so subclass fields are kept, and names the root element
                // after that type's namespace rather than its name.
                XmlSerializer item_serializer = new XmlSerializer(t, new XmlRootAttribute() { ElementName = value.GetType().Namespace });
                item_serializer.Serialize(writer, value);

                writer.WriteEndElement();
            }
        }

        #endregion
    }
};
