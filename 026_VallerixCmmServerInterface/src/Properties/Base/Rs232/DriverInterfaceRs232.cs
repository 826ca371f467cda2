/*
 * Serial-port line settings as enums for parity, stop bits and handshake; every member has an
 * explicit integer value starting from zero.
 */
namespace Vallerix.Cmm.Server.Interface.Properties.Base.Rs232
{
	#region enum Parity

	public enum Parity
	{
		None = 0,
		Odd = 1,
		Even = 2,
		Mark = 3,
		Space = 4
	}
	#endregion	

	#region enum StopBits

	public enum StopBits
	{
		None = 0,
		One = 1,
		Two = 2,
		OnePointFive = 3
	}
	#endregion	

	#region enum Handshake

	public enum Handshake
	{
		None = 0,
		XOnXOff = 1,
		RequestToSend = 2,
		RequestToSendXOnXOff = 3
	}
	#endregion	
}
