namespace Meltazo.Calibration.Devices.XM
{
	/// <summary>
	/// Helper methods for <see cref="DiodeServoParameters"/>.
	/// </summary>
	public static class DiodeServoParametersHelpers
	{
		/// <summary>
		/// Returns blanking pulse parameter from configuration byte.
		/// </summary>
		/// <param name="config">Configuration byte.</param>
		/// <returns>Disabled status of blanking pulse.</returns>
		public static bool IsBlankingPulseDisabled(byte config)
		{
			// Bit 0 carries the blanking-pulse flag, the same bit ConvertMode sets for
			// disableBlankingPulse.
			return (config & 0x01) == 0x01;
		}

		/// <summary>
		/// Returns modulation parameter from deserialized diode configuration.
		/// </summary>
		/// <param name="config">Configuration byte.</param>
		/// <returns>Current value.</returns>
		public static ModulationSelection ExtractModulation(byte config)
		{
			// Bit 3 switches modulation on and bit 4 then picks the diode, so 0x10 alone with bit
			// 3 clear still reads as Off.
			if ((config & 0x08) == 0)
				return ModulationSelection.Off;
			else
				return (config & 0x10) == 0 ? ModulationSelection.Diode1 : ModulationSelection.Diode2;
		}

		/// <summary>
		/// Returns diode selection mode from configuration byte.
		/// </summary>
		/// <param name="config">Configuration byte.</param>
		/// <returns>Diode mode.</returns>
		public static DiodeSelection ExtractDiodeSelectionMode(byte config)
		{
			// Both selection bits set means Off, so this test must come before the single-bit
			// tests or 0x06 would read as Diode2.
			if ((config & 0x06) == 0x06)
				return DiodeSelection.Off;
			if ((config & 0x04) == 0x04)
				return DiodeSelection.Diode2;
			if ((config & 0x02) == 0x02)
				return DiodeSelection.Diode1;

			// Neither bit 1 nor bit 2 set means both diodes run normally.
			return DiodeSelection.Normal;
		}

		/// <summary>
		/// Converts diode mode parameter into LX settings.
		/// </summary>
		/// <param name="value">Selection mode.</param>
		/// <param name="modulation">Modulation selection.</param>
		/// <param name="disableBlankingPulse">Disable Blanking Pulse.</param>
		/// <param name="swapDiode">Swap Diode.</param>
		/// <param name="enableRollSimulator">Enable Roll Simulator.</param>
		/// <returns>Diode configuration byte.</returns>
		public static byte ConvertMode(DiodeSelection value, ModulationSelection modulation, bool disableBlankingPulse, bool swapDiode, bool enableRollSimulator)
		{
			// Bit layout: 0x01 blanking off, 0x02/0x04 diode selection, 0x08 modulation on, 0x10
			// modulation on diode 2, 0x20 swap, 0x40 roll simulator.
			byte result;
			switch (value)
			{
				// Off returns at once as bare 0x06, so modulation, blanking, swap and roll flags
				// are dropped when the diodes are off.
				case DiodeSelection.Off:
					result = 0x06;
					return result;
				case DiodeSelection.Diode1:
					result = 0x02;
					break;
				case DiodeSelection.Diode2:
					result = 0x04;
					break;
				default:
					result = 0x00;
					break;
			}

			switch (modulation)
			{
				case ModulationSelection.Diode1:
					result |= 0x08;
					break;
				case ModulationSelection.Diode2:
					// 0x18 sets both the modulation-on bit and the diode-2 bit, so it reads back
					// as Diode2.
					result |= 0x18;
					break;
			}

			if (disableBlankingPulse)
			{
				result |= 0x01;
			}

			if(swapDiode)
			{
				result |= 0x20;
			}

			if(enableRollSimulator)
			{
				result |= 0x40;
			}

			return result;
		}
	}
}
