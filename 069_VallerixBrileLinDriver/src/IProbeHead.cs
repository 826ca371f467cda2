/*
 * Contract for sending a command string and receiving its reply.
 */
namespace Vallerix.BrileLin.Driver
{
	public interface IProbeHead
	{
		int Send(string command, ref string response);
	}
}
