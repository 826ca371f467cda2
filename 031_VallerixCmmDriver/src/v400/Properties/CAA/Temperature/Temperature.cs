using System;

using Vallerix.Cmm.Driver.Devices;

namespace Vallerix.Cmm.Driver.v400.Properties.CAA.Temperature
{
	/// <summary>
	/// Temperatures and expansion coefficients are each stored as one five-element array on the
	/// device. Every property reads the whole array and uses one element.
	/// </summary>
	class Temperature : Property
	{
		public Temperature(Vallerix.Cmm.Driver.Devices.Cmc cmc)
			: base(cmc)
		{
		}

		/// <summary>
		/// Part Temperature X
		/// </summary>
		public double X
		{
			get
			{
				lock (cmc)
				{
					// temporary temperature values
					Double[] pcutemp = new Double[5];
					// The buffer is sized at five to hold the X, Y, Z and part entries of the
					// temperature array.
					cmc.Controller.Communication.Device.CAAGetTemperature(ref pcutemp);
					// return the 'X' component of the PCU temperature
					return pcutemp[(int)EPCUTemperature.ePCUTemp_X];
				}
			}
			set
			{
				// Read-modify-write under the controller lock. Without the lock, two setters
				// running at once could each write back a stale copy and undo the other's change.
				lock (cmc)
				{
					Double[] pcutemp = new Double[5];
					// The current values are read first because CAASetTemperature replaces every
					// entry, so the untouched entries must hold their device values.
					cmc.Controller.Communication.Device.CAAGetTemperature(ref pcutemp);
					// assign the 'X' component to the given value
					pcutemp[(int)EPCUTemperature.ePCUTemp_X] = value;
					// update all temperatures
					cmc.Controller.Communication.Device.CAASetTemperature(pcutemp);
				}
			}
		}

		/// <summary>
		/// Part Temperature Y
		/// </summary>
		public double Y
		{
			get
			{
				lock (cmc)
				{
					// temporary temperature values
					Double[] pcutemp = new Double[5];
					cmc.Controller.Communication.Device.CAAGetTemperature(ref pcutemp);
					// return the 'Y' component of the PCU temperature
					return pcutemp[(int)EPCUTemperature.ePCUTemp_Y];
				}
			}
			set
			{
				lock (cmc)
				{
					Double[] pcutemp = new Double[5];
					cmc.Controller.Communication.Device.CAAGetTemperature(ref pcutemp);
					// assign the 'Y' component to the given value
					pcutemp[(int)EPCUTemperature.ePCUTemp_Y] = value;
					// update all temperatures
					cmc.Controller.Communication.Device.CAASetTemperature(pcutemp);
				}
			}
		}

		/// <summary>
		/// Part Temperature Z
		/// </summary>
		public double Z
		{
			get
			{
				lock (cmc)
				{
					// temporary temperature values
					Double[] pcutemp = new Double[5];
					cmc.Controller.Communication.Device.CAAGetTemperature(ref pcutemp);
					// return the 'Z' component of the PCU temperature
					return pcutemp[(int)EPCUTemperature.ePCUTemp_Z];
				}
			}
			set
			{
				lock (cmc)
				{
					Double[] pcutemp = new Double[5];
					cmc.Controller.Communication.Device.CAAGetTemperature(ref pcutemp);
					// assign the 'Z' component to the given value
					pcutemp[(int)EPCUTemperature.ePCUTemp_Z] = value;
					// update all temperatures
					cmc.Controller.Communication.Device.CAASetTemperature(pcutemp);
				}
			}
		}

		/// <summary>
		/// Part Temperature
		/// </summary>
		public double Part
		{
			// get/set pcu part temperature
			get
			{
				// Part temperature shares the array with the axis temperatures, so setting it also
				// rewrites X, Y and Z with the values just read.
				lock (cmc)
				{
					// temporary part temp values
					Double[] pcutemp = new Double[5];
					cmc.Controller.Communication.Device.CAAGetTemperature(ref pcutemp);
					// return the 'part' PCU temperature
					return pcutemp[(int)EPCUTemperature.ePCUTemp_Part];
				}
			}
			set
			{
				lock (cmc)
				{
					Double[] pcutemp = new Double[5];
					cmc.Controller.Communication.Device.CAAGetTemperature(ref pcutemp);
					// assign the 'part' temp to the given value
					pcutemp[(int)EPCUTemperature.ePCUTemp_Part] = value;
					// update all temperatures
					cmc.Controller.Communication.Device.CAASetTemperature(pcutemp);
				}
			}
		}

		/// <summary>
		/// Part Temperature Coefficient X
		/// </summary>
		public double XCoeff
		{
			// get/set expansion coefficient x
			get
			{
				// Coefficients use a separate array from the temperatures. Setting a coefficient
				// never touches the temperature array, and the reverse also holds.
				lock (cmc)
				{
					// temporary coefficient values
					Double[] pcuxpan = new Double[5];
					cmc.Controller.Communication.Device.CAAGetXpanCoeffs(ref pcuxpan);
					// return the 'X coefficient' of expansion
					return pcuxpan[(int)EPCUXPanCoeff.eXpanCoeff_X];
				}
			}
			set
			{
				// Same read-modify-write as the temperatures. CAASetXpanCoeffs writes all entries,
				// so the lock and the prior read keep the other coefficients intact.
				lock (cmc)
				{
					Double[] pcuxpan = new Double[5];
					cmc.Controller.Communication.Device.CAAGetXpanCoeffs(ref pcuxpan);
					// assign the 'X coefficient' of expansion to the given value
					pcuxpan[(int)EPCUXPanCoeff.eXpanCoeff_X] = value;
					// update all coefficients of expansion
					cmc.Controller.Communication.Device.CAASetXpanCoeffs(pcuxpan);
				}
			}
		}

		/// <summary>
		/// Part Temperature Coefficient Y
		/// </summary>
		public double YCoeff
		{
			// get/set expansion coefficient y
			get
			{
				lock (cmc)
				{
					// temporary coefficient values
					Double[] pcuxpan = new Double[5];
					cmc.Controller.Communication.Device.CAAGetXpanCoeffs(ref pcuxpan);
					// return the 'Y coefficient' of expansion
					return pcuxpan[(int)EPCUXPanCoeff.eXpanCoeff_Y];
				}
			}
			set
			{
				lock (cmc)
				{
					Double[] pcuxpan = new Double[5];
					cmc.Controller.Communication.Device.CAAGetXpanCoeffs(ref pcuxpan);
					// assign the 'Y coefficient' of expansion to the given value
					pcuxpan[(int)EPCUXPanCoeff.eXpanCoeff_Y] = value;
					// update all coefficients of expansion
					cmc.Controller.Communication.Device.CAASetXpanCoeffs(pcuxpan);
				}
			}
		}

		/// <summary>
		/// Part Temperature Coefficient Z
		/// </summary>
		public double ZCoeff
		{
			// get/set expansion coefficient z
			get
			{
				lock (cmc)
				{
					// temporary coefficient values
					Double[] pcuxpan = new Double[5];
					cmc.Controller.Communication.Device.CAAGetXpanCoeffs(ref pcuxpan);
					// return the 'Z coefficient' of expansion
					return pcuxpan[(int)EPCUXPanCoeff.eXpanCoeff_Z];
				}
			}
			set
			{
				lock (cmc)
				{
					Double[] pcuxpan = new Double[5];
					cmc.Controller.Communication.Device.CAAGetXpanCoeffs(ref pcuxpan);
					// assign the 'Z coefficient' of expansion to the given value
					pcuxpan[(int)EPCUXPanCoeff.eXpanCoeff_Z] = value;
					// update all coefficients of expansion
					cmc.Controller.Communication.Device.CAASetXpanCoeffs(pcuxpan);
				}
			}
		}

		/// <summary>
		/// Part Temperature Coefficient Part
		/// </summary>
		public double PartCoeff
		{
			// get/set expansion coefficient part
			get
			{
				lock (cmc)
				{
					// temporary coefficient values
					Double[] pcuxpan = new Double[5];
					cmc.Controller.Communication.Device.CAAGetXpanCoeffs(ref pcuxpan);
					// return the 'Part coefficient' of expansion
					return pcuxpan[(int)EPCUXPanCoeff.eXpanCoeff_Part];
				}
			}
			set
			{
				lock (cmc)
				{
					Double[] pcuxpan = new Double[5];
					cmc.Controller.Communication.Device.CAAGetXpanCoeffs(ref pcuxpan);
					// assign the 'Part coefficient' of expansion to the given value
					pcuxpan[(int)EPCUXPanCoeff.eXpanCoeff_Part] = value;
					// update all coefficients of expansion
					cmc.Controller.Communication.Device.CAASetXpanCoeffs(pcuxpan);
				}
			}
		}
	}
}
