/*
 * Pairs a Connectable item with a serial number; both are fixed at construction, exposed read-only
 * and stored without null checks.
 */
using Meltazo.IO;
using Meltazo.Calibration.Instrumentation;

using PropertyId = Meltazo.Calibration.XCalibration.PropertyId;

namespace Meltazo.Calibration.XLLaserSystem.DX10Sdk
{
	internal class Connection
	{
		private readonly Connectable m_item;
		private readonly string      m_serialNumber;
		
		public Connectable Item
		{
			get { return m_item; }
		}

		public string SerialNumber
		{
			get { return m_serialNumber; }
		}

		internal Connection(Connectable item, string serialNumber)
		{
			m_item         = item;
			m_serialNumber = serialNumber;
		}
	}
}
