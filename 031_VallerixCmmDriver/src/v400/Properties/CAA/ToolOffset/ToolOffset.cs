using System;

using Vallerix.Cmm.Driver.Devices;


namespace Vallerix.Cmm.Driver.v400.Properties.CAA.ToolOffset
{
	/// <summary>
	/// Each axis is stored inside one three-element offset array on the device. Reads fetch the
	/// whole array and return one element.
	/// </summary>
	class ToolOffset : Property
	{
		public ToolOffset(Vallerix.Cmm.Driver.Devices.Cmc cmc)
			: base(cmc)
		{
		}

		/// <summary>
		/// Tool Offset X
		/// </summary>
		public Double X
		{
			get
			{
				lock (cmc)
				{
					// temporary toolset values
					Double[] pcutool = new Double[3];
					// The buffer must hold three elements because all three axis indices are read
					// from it.
					cmc.Controller.Communication.Device.CAAGetToolOffset(ref pcutool);
					// return the 'X' component of the PCU tool offset
					return pcutool[(int)EPCUAxis.ePCU_COORD_X];
				}
			}
			set
			{
				// Setting one axis is a read-modify-write of the whole array. The lock keeps
				// another setter from writing in between, which would otherwise lose one of the
				// two updates.
				lock (cmc)
				{
					Double[] pcutool = new Double[3];
					// Reading first keeps the other two axes at their current device values,
					// because CAASetToolOffset writes all three.
					cmc.Controller.Communication.Device.CAAGetToolOffset(ref pcutool);
					// assign the 'X' component to the given value
					pcutool[(int)EPCUAxis.ePCU_COORD_X] = value;
					// write back the tool offset
					cmc.Controller.Communication.Device.CAASetToolOffset(pcutool);
				}
			}
		}

		/// <summary>
		/// Tool Offset Y
		/// </summary>
		public Double Y
		{
			get
			{
				lock (cmc)
				{
					// temporary toolset values
					Double[] pcutool = new Double[3];
					cmc.Controller.Communication.Device.CAAGetToolOffset(ref pcutool);
					// return the 'Y' component of the PCU tool offset
					return pcutool[(int)EPCUAxis.ePCU_COORD_Y];					
				}
			}
			set
			{
				lock (cmc)
				{
					Double[] pcutool = new Double[3];
					cmc.Controller.Communication.Device.CAAGetToolOffset(ref pcutool);
					// assign the 'Y' component to the given value
					pcutool[(int)EPCUAxis.ePCU_COORD_Y] = value;	
					// write back the tool offset
					cmc.Controller.Communication.Device.CAASetToolOffset(pcutool);
				}
			}
		}

		/// <summary>
		/// Tool Offset Z
		/// </summary>
		public Double Z
		{
			get
			{
				lock (cmc)
				{
					// temporary toolset values
					Double[] pcutool = new Double[3];
					cmc.Controller.Communication.Device.CAAGetToolOffset(ref pcutool);
					// return the 'Z' component of the PCU tool offset
					return pcutool[(int)EPCUAxis.ePCU_COORD_Z];
				}
			}
			set
			{
				lock (cmc)
				{
					Double[] pcutool = new Double[3];
					cmc.Controller.Communication.Device.CAAGetToolOffset(ref pcutool);
					// assign the 'Z' component to the given value
					pcutool[(int)EPCUAxis.ePCU_COORD_Z] = value;
					// write back the tool offset
					cmc.Controller.Communication.Device.CAASetToolOffset(pcutool);
				}
			}
		}
	}
}
