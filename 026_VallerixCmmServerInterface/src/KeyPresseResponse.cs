using System.Xml;	// Need to add reference to Xml object

namespace Vallerix.Cmm.Server.Interface
{
    using System.Globalization;

    /// <summary>
	/// Summary description for KeyPressEResponse.
	/// </summary>
	public class KeyPressEResponse : Response 
	{
		string keyName;

		/// <summary>
		/// Key press events always use tag number 0 with an event tag.
		/// </summary>
		public KeyPressEResponse() : base(0, tagIdType.EventTag, responseNameType.DataKeyPressE)	{ }

		/// <summary>
		/// constructor for the keyPress response
		/// </summary>
		/// <param name="inKeyName">name of the key pressed</param>
		public KeyPressEResponse(string inKeyName) : base(0, tagIdType.EventTag, responseNameType.DataKeyPressE)
		{
			keyName = inKeyName;
		}

		~KeyPressEResponse()	{ }	// destructor

		/// <summary>
		/// set the Keyname member variable
		/// </summary>
		/// <param name="inKeyName">Name of the key pressed</param>
		public void setKeyName(string inKeyName)
		{
			keyName = inKeyName;
		}

		/// <summary>
		/// retrieve the key name corresponding to the key pressed
		/// </summary>
		/// <returns>key name</returns>
		public string getKeyName()
		{
			return keyName;
		}
		/// <summary>
		/// Writes the fixed event tag E0000 itself and does not use a tag string from the base
		/// class. The key name goes inside double quotes, e.g. E0000 # KeyPress("F1").
		/// </summary>
		protected override string getResponseStringT(string tagString)
		{
			NumberFormatInfo nfi = NumberFormatInfo.InvariantInfo;
            return string.Format(nfi, "E0000 # KeyPress({0}{1}{2})", '"', keyName, '"');
		}
	}
}
