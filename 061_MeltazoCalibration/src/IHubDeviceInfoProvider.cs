using System.Collections.Generic;

namespace Meltazo.Calibration
{
	/// <summary>
	/// Extended interface for a device that is both a hub and a node such as EtherCAT node based compensator
	/// </summary>
	public interface IHubDeviceInfoProvider : IDeviceInfoProvider
	{
		/// <summary>
		/// Gets values, it is assumed to be a list of nodes in Ethercat network
		/// </summary>
		IList<IDeviceInfoProvider> Nodes { get; }
	}
}
