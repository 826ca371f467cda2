using System.Xml;	// Need to add reference to Xml object

namespace Vallerix.Cmm.Server.Interface
{
    using System.Globalization;

    /// <summary>
	/// server response returned by the execution of some commands
	/// </summary>
	public class StringResponse : Response
	{
		string data;

		/// <summary>
		/// Tag-only form: data stays null until setData is called.
		/// </summary>
		public StringResponse(int inTagNumber) : base(inTagNumber, tagIdType.CommandTag, responseNameType.DataString) {}

		/// <summary>
		/// constructor
		/// </summary>
		/// <param name="inTagNumber">tag identifing command</param>
		/// <param name="inData">string to send back</param>
		public StringResponse(int inTagNumber, string inData)	: base(inTagNumber, tagIdType.CommandTag, responseNameType.DataString)
		{
			data = inData;
		}

		~StringResponse() {}

		/// <summary>
		/// set the string to send back
		/// </summary>
		/// <param name="inData">string to send back</param>
		public void setData(string inData)
		{
			data = inData;
		}

		/// <summary>
		/// retrieve the string to send back
		/// </summary>
		/// <returns>string for response</returns>
		public string getData()
		{
			return data;
		}

		protected override string getResponseStringT(string tagString)
		{
			NumberFormatInfo nfi = NumberFormatInfo.InvariantInfo;

			// The data goes inside double quotes, e.g. tag # "text". Null data prints as ""
			// because string.Format treats a null argument as empty.
			string retString = string.Format(nfi, "{0} # \"{1}\"", tagString, data);
			
			return retString;
		}
	}
}
