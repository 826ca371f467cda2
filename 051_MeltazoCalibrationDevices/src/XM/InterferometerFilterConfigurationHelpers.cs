namespace Meltazo.Calibration.Devices.XM
{
	/// <summary>
	/// Helper methods for <see cref="InterferometerFilterConfiguration"/>.
	/// </summary>
	public static class InterferometerFilterConfigurationHelpers
	{
		/// <summary>
		/// Returns finite impulse response averaging filter selected status from hardware state.
		/// </summary>
		/// <param name="config">Configuration state.</param>
		/// <returns>Status of finite impulse response averaging filter.</returns>
		public static bool IsFiniteImpulseResponseAveragingFilterSelected(ushort config)
		{
			// Bit 4 is tested on its own and is never set by ConvertFilterConfiguration.
			return (config & 0x10) != 0;
		}

		/// <summary>
		/// Returns Exponential Filter Tap from hardware state.
		/// </summary>
		/// <param name="config">Hardware state.</param>
		/// <returns>Exponential Filter Tap.</returns>
		public static ExponentialFilterTap ExtractExponentialFilterTap(ushort config)
		{
			// Bits 2 and 3 hold the tap; for example 0x0D gives (0x0D >> 2) & 3 = 3, which is FT3.
			int value = (config >> 2) & 0x03;
			switch (value)
			{
				case 1:
					return ExponentialFilterTap.FT1;
				case 2:
					return ExponentialFilterTap.FT2;
				case 3:
					return ExponentialFilterTap.FT3;
				default:
					return ExponentialFilterTap.None;
			}
		}

		/// <summary>
		/// Returns decimation factor from hardware state.
		/// </summary>
		/// <param name="config">Hardware state.</param>
		/// <returns>Decimation factor.</returns>
		public static DecimationFactor ExtractDecimationFactor(ushort config)
		{
			// Bits 0 and 1 hold the decimation; zero means no decimation, which maps to
			// Sample20MHz.
			int value = config & 0x03;
			switch (value)
			{
				case 1:
					return DecimationFactor.Sample78kHz;
				case 2:
					return DecimationFactor.Sample19kHz;
				case 3:
					return DecimationFactor.Sample4kHz;
				default:
					return DecimationFactor.Sample20MHz;
			}
		}

		/// <summary>
		/// Converts filter configuration parameter into LX settings.
		/// </summary>
		/// <param name="factor">Decimation factor parameter.</param>
		/// <param name="tap">Exponential Filter Tap parameter.</param>
		/// <returns>Hardware state to be sent to hardware.</returns>
		public static int ConvertFilterConfiguration(DecimationFactor factor, ExponentialFilterTap tap)
		{
			// The result mirrors the two Extract methods, decimation in bits 0-1 and tap in bits
			// 2-3, so Sample4kHz with FT2 gives 0x03 | 0x08 = 0x0B.
			int result = 0;
			// Sample20MHz and any other value leave bits 0-1 clear.
			switch (factor)
			{
				case DecimationFactor.Sample78kHz:
					result |= 0x01;
					break;
				case DecimationFactor.Sample19kHz:
					result |= 0x02;
					break;
				case DecimationFactor.Sample4kHz:
					result |= 0x03;
					break;
			}

			// None leaves bits 2-3 clear.
			switch (tap)
			{
				case ExponentialFilterTap.FT1:
					result |= 0x04;
					break;
				case ExponentialFilterTap.FT2:
					result |= 0x08;
					break;
				case ExponentialFilterTap.FT3:
					result |= 0x0C;
					break;
			}

			return result;
		}
	}
}
