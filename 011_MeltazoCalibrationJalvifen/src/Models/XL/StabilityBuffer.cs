namespace Meltazo.Calibration.Jalvifen.Models.XL
{
	using System;
	using System.Collections.Generic;

	/// <summary>
	/// Encapsulates determination of triggered (stabilised) conditions.
	/// </summary>
	public class StabilityBuffer
	{
		/// <summary>
		/// The fixed stability value.
		/// </summary>
		private readonly double m_stability;

		/// <summary>
		/// The required trigger dwell count.
		/// </summary>
		private readonly double m_triggerDwellCount;

		/// <summary>
		/// The triggered readings buffer.
		/// </summary>
		private List<double> m_buffer;

		/// <summary>
		/// The reporting interface.
		/// </summary>
		private IProgress<double> m_progress;

		/// <summary>
		/// The buffer minimum.
		/// </summary>
		private double m_bufferMin;

		/// <summary>
		/// The buffer maximum
		/// </summary>
		private double m_bufferMax;

		/// <summary>
		///  Previous Progress
		/// </summary>
		private double previousProgress;

		/// <summary>
		/// Initialises a new instance of the <see cref="StabilityBuffer"/> class.
		/// </summary>
		/// <param name="stability">
		/// The stability factor used to remove any outliers.
		/// </param>
		/// <param name="dwell">
		/// The number of readings required within the tolerance factor.
		/// </param>
		/// <param name="progress">
		/// The progress reporting interface.
		/// </param>
		public StabilityBuffer( double stability, double dwell, IProgress<double> progress )
		{
			// Negative dwell or stability values are rejected; zero is accepted.
			if ( dwell < 0.0 )
			{
				throw new ArgumentOutOfRangeException(nameof(dwell), "TriggerDwell");
			}

			if ( stability < 0.0 )
			{
				throw new ArgumentOutOfRangeException(nameof(stability), "TriggerStability");
			}
			m_progress = progress;
			m_stability = stability;
			m_triggerDwellCount = dwell;
			m_buffer = new List<double>();
		}

		/// <summary>
		/// Resets this instance.
		/// </summary>
		public void Reset()
		{
			m_buffer.Clear();
			if (m_progress != null)
			{
				Report(0.0);
			}
		}

		/// <summary>
		/// Check the stability for the new reading and determines whether then maximum spread within the buffer
		/// has stabilised using a nominal stability metric, detecting when the maximum spread within the buffer is within 
		/// <see cref="m_stability"/> for <see cref="m_triggerDwellCount"/> number of readings.
		/// </summary>
		/// <param name="reading">The reading.</param>
		public bool CheckStability(double reading)
		{
			// A dwell of one reading or less counts as stable at once and buffers nothing.
			if (m_triggerDwellCount <= 1.0)
			{
				return true;
			}

			m_buffer.Add(reading);
			// The first reading only sets the range; it cannot meet a dwell greater than one.
			if (m_buffer.Count == 1)
			{
				m_bufferMin = reading;
				m_bufferMax = reading;
				return false;
			}

			if (reading < m_bufferMin)
			{
				m_bufferMin = reading;
			}
			if (reading > m_bufferMax)
			{
				m_bufferMax = reading;
			}

			// On a spread breach the range is rebuilt from the newest reading backwards, and the
			// older readings, from the first one that breaks the spread, are removed. The newest
			// reading is always kept.
			if (m_bufferMax - m_bufferMin > m_stability)
			{
				m_bufferMax = reading;
				m_bufferMin = reading;

				// If the readings are could be stabilizing reorder
				// those readings above the buffer max or below the 
				// buffer min and then reset the buffer with those readings 
				// still within the stability tolerance. i.e. find 
				// index where we then still have a stable tolerance
				for (int i = m_buffer.Count - 2; i >= 0; i--)
				{
					double value = m_buffer[i];
					if (value < m_bufferMin)
					{
						m_bufferMin = value;
					}

					if (value > m_bufferMax)
					{
						m_bufferMax = value;
					}

					if (m_bufferMax - m_bufferMin > m_stability)
					{
						// Removes index i as well, because that reading caused the breach.
						m_buffer.RemoveRange(0, i + 1);
						break;
					}
				}
			}

			if (m_progress != null)
			{
				// For example 30 of 100 readings gives 30 percent.
				Report(m_buffer.Count / m_triggerDwellCount * 100);
			}

			return (m_buffer.Count >= m_triggerDwellCount);
		}

		/// <summary>
		/// Reports the specified progress.
		/// </summary>
		/// <param name="progress">The progress.</param>
		private void Report(double progress)
		{
			// Uses an absolute difference, so a Reset back to 0 is also reported.
			if (Math.Abs(progress - this.previousProgress) > 0.1)
			{
				this.m_progress.Report(progress);
				this.previousProgress = progress;
			}
		}
	}
}
