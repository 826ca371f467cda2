using System.Runtime.Serialization;

namespace Meltazo.Tamhini.Remoting
{
	/// <summary>
	/// Occurs when the carto generate service generates a fault message.
	/// </summary>
	[DataContract]
	public class WcfCartoGenerateFault
	{
		/// <summary>
		/// Gets or sets the error message.
		/// </summary>
		/// <value>The error message.</value>
		[DataMember]
		public string Message { get; set; }
	}
}
