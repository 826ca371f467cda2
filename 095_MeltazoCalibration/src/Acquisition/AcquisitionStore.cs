/*
 * Holds one captured waveform in a single array. The front part is a ring of pre-trigger samples,
 * and the post-trigger samples are appended after the filled part of the ring. Call Initialize
 * first, then feed samples through AddValueToPreTrigger until the trigger, then through
 * AddValueToPostTrigger until IsAcquisitionComplete. The two Add methods share one decimation
 * counter, so sampling keeps its step across the switch. Read, the indexer and Values turn the
 * ring back into time order, oldest sample first.
 */
using System;
using System.Collections.Generic;

namespace Meltazo.Calibration.Acquisition
{
	/// <summary>
	/// A buffered waveform store implementation.
	/// </summary>
	public class AcquisitionStore
	{
		/// <summary>
		/// Defaults give a record of one post-trigger sample, no pre-trigger ring, and every input
		/// sample kept.
		/// </summary>
		public AcquisitionStore()
		{
			m_sampleStepSize = 1;
			m_postTriggerLength = 1;
		}

		/// <summary>
		/// Copies up to count samples in time order, starting at waveformOffset, and returns how
		/// many were copied. It returns 0 before Initialize or when the offset is at or past
		/// RecordCount.
		/// </summary>
		public int Read(double[] buffer, int bufferOffset, int waveformOffset, int count)
		{
			if(buffer == null)
			{
				throw new ArgumentNullException("buffer");
			}
			if(bufferOffset < 0)
			{
				throw new ArgumentOutOfRangeException("bufferOffset", XLLaserSystem.Properties.Resources.ArgumentOutOfRange_NeedNonNegNum);
			}
			if(waveformOffset < 0)
			{
				throw new ArgumentOutOfRangeException("waveformOffset", XLLaserSystem.Properties.Resources.ArgumentOutOfRange_NeedNonNegNum);
			}
			if(count < 0)
			{
				throw new ArgumentOutOfRangeException("count", XLLaserSystem.Properties.Resources.ArgumentOutOfRange_NeedNonNegNum);
			}
			if(buffer.Length < bufferOffset + count)
			{
				throw new ArgumentException(XLLaserSystem.Properties.Resources.Argument_InvalidOffLen, "bufferOffset");
			}

			if(m_buffer == null)
			{
				return 0;
			}

			if(waveformOffset >= RecordCount)
			{
				return 0;
			}

			int number = 0;
			// A read that starts inside the pre-trigger part continues into the post-trigger part
			// from its first sample.
			if(waveformOffset < m_preTriggerCount)
			{
				number = ReadPreTrigger(buffer, bufferOffset, waveformOffset, count);
				number += ReadPostTrigger(buffer, bufferOffset + number, 0, count - number);
			}
			else
			{
				waveformOffset -= m_preTriggerCount;
				number = ReadPostTrigger(buffer, bufferOffset, waveformOffset, count);
			}
			return number;
		}

		private int ReadPostTrigger(double[] buffer, int bufferOffset, int waveformOffset, int count)
		{
			if(count <= 0)
			{
				return 0;
			}

			// The limit comes from the post-trigger samples captured so far, not from
			// PostTriggerLength.
			int readable = m_postTriggerCount - waveformOffset;
			if(count > readable)
			{
				count = readable;
			}

			int sourceIndex = m_preTriggerCount + waveformOffset;
			Array.Copy(m_buffer, sourceIndex, buffer, bufferOffset, count);
			return count;
		}

		private int ReadPreTrigger(double[] buffer, int bufferOffset, int waveformOffset, int count)
		{
			if(count <= 0)
			{
				return 0;
			}

			int readable = m_preTriggerCount - waveformOffset;
			if(readable <= 0)
			{
				return 0;
			}

			if(count > readable)
			{
				count = readable;
			}

			int sourceIndex = waveformOffset;
			// While the ring has not yet wrapped, the oldest sample is at slot 0, so logical and
			// physical positions match.
			if(m_preTriggerCount < m_preTriggerLength)
			{
				Array.Copy(m_buffer, sourceIndex, buffer, bufferOffset, count);
			}
			else
			{
				// Once the ring is full, the oldest sample sits at m_preTriggerIndex. Example:
				// length 5, index 3, offset 1 gives slot 4.
				sourceIndex += m_preTriggerIndex;
				if(sourceIndex >= m_preTriggerLength)
				{
					sourceIndex -= m_preTriggerLength;
				}

				// The start wrapped to before the write position, so the whole run up to the write
				// position is contiguous.
				if(sourceIndex < m_preTriggerIndex)
				{
					Array.Copy(m_buffer, sourceIndex, buffer, bufferOffset, count);
				}
				else
				{
					// Otherwise the copy splits at the ring end. Example: length 5, start 4, count
					// 4 copies one sample from slot 4, then three from slot 0.
					int number = m_preTriggerLength - sourceIndex;
					if(number > count)
					{
						number = count;
					}

					Array.Copy(m_buffer, sourceIndex, buffer, bufferOffset, number);
					bufferOffset += number;

					int number2 = count - number;
					if(number2 > 0)
					{
						Array.Copy(m_buffer, 0, buffer, bufferOffset, number2);
					}
				}
			}
			return count;
		}

		/// <summary>
		/// Initializes the store ready to acquire a new waveform.
		/// </summary>
		public void Initialize()
		{
			m_step = 0;
			m_preTriggerIndex = 0;
			m_preTriggerCount = 0;
			m_postTriggerCount = 0;
			m_error = false;
			m_errorKinds = AcquisitionErrorKinds.None;
			// An existing array is reused when it is large enough for PreTriggerLength plus
			// PostTriggerLength.
			if(m_buffer == null ||
				m_buffer.Length < RecordLength)
			{
				m_buffer = new double[RecordLength];
			}
		}

		/// <summary>
		/// Decimates input. After Initialize the counter is 0, so the first call is kept. With a
		/// step of 3, calls 1, 4, 7 and so on are kept.
		/// </summary>
		private bool GetNextSample()
		{
			m_step--;
			if(m_step > 0)
			{
				return false;
			}

			m_step = m_sampleStepSize;
			return true;
		}

		public void AddValueToPreTrigger(double value)
		{
			if(m_buffer == null)
			{
				throw new InvalidOperationException();
			}
			// A zero-length ring stores nothing and does not advance the step counter.
			if(PreTriggerLength <= 0)
			{
				return;
			}
			if(!GetNextSample())
			{
				return;
			}

			// Only the most recent NaN slot is remembered. When that slot is overwritten with a
			// number, the error and any added kinds are cleared.
			if(double.IsNaN(value))
			{
				m_error = true;
				m_lastError = m_preTriggerIndex;
			}
			else if(m_error && m_lastError == m_preTriggerIndex)
			{
				m_error = false;
				m_errorKinds = AcquisitionErrorKinds.None;
			}

			m_buffer[m_preTriggerIndex] = value;
			m_preTriggerIndex++;
			if(m_preTriggerIndex >= m_preTriggerLength)
			{
				m_preTriggerIndex = 0;
			}

			if(m_preTriggerCount < m_preTriggerLength)
			{
				m_preTriggerCount++;
			}
		}

		public void AddValueToPostTrigger(double value)
		{
			if(m_buffer == null)
			{
				throw new InvalidOperationException();
			}
			if(!GetNextSample())
			{
				return;
			}

			// A NaN in the post-trigger part stays flagged until the next Initialize.
			m_error = m_error || double.IsNaN(value);
			if(m_postTriggerCount < m_postTriggerLength)
			{
				// The next free position follows the pre-trigger samples captured so far. Samples
				// beyond PostTriggerLength are dropped.
				m_buffer[RecordCount] = value;
				m_postTriggerCount++;
			}
		}

		public bool IsPreTriggerCaptured
		{
			get
			{
				return PreTriggerLength == PreTriggerCount;
			}
		}

		public int PreTriggerLength
		{
			get
			{
				return m_preTriggerLength;
			}
			set
			{
				if(value < 0)
				{
					throw new ArgumentOutOfRangeException("value", XLLaserSystem.Properties.Resources.ArgumentOutOfRange_NeedNonNegNum);
				}
				m_preTriggerLength = value;
			}
		}

		public int PostTriggerLength
		{
			get
			{
				return m_postTriggerLength;
			}
			set
			{
				if(value < 1)
				{
					throw new ArgumentOutOfRangeException("value", XLLaserSystem.Properties.Resources.ArgumentOutOfRange_PosNum);
				}
				m_postTriggerLength = value;
			}
		}

		/// <summary>
		/// The total pre-and-post trigger length.
		/// </summary>
		public int RecordLength
		{
			get
			{
				return m_preTriggerLength + m_postTriggerLength;
			}
		}

		public int PreTriggerCount
		{
			get
			{
				return m_preTriggerCount;
			}
		}

		public int PostTriggerCount
		{
			get
			{
				return m_postTriggerCount;
			}
		}

		public int RecordCount
		{
			get
			{
				return m_preTriggerCount + m_postTriggerCount;
			}
		}

		public int SampleStepSize
		{
			get
			{
				return m_sampleStepSize;
			}
			set
			{
				// The step size must be a positive integer.
				if(value <= 0)
				{
					throw new ArgumentOutOfRangeException("value", XLLaserSystem.Properties.Resources.ArgumentOutOfRange_NeedNonNegNum);
				}
				m_sampleStepSize = value;
			}
		}

		public bool IsAcquisitionComplete
		{
			get
			{
				return m_postTriggerCount >= m_postTriggerLength;
			}
		}

		public bool Error
		{
			get
			{
				return m_error;
			}
		}

		public void AddErrorKinds(AcquisitionErrorKinds errorKinds)
		{
			m_errorKinds |= errorKinds;
		}

		public AcquisitionErrorKinds ErrorKinds
		{
			get
			{
				AcquisitionErrorKinds kinds = m_errorKinds;
				// Reports Unspecified when a NaN was seen but no kinds were added.
				if(Error && kinds == AcquisitionErrorKinds.None)
				{
					kinds = AcquisitionErrorKinds.Unspecified;
				}
				return kinds;
			}
		}

		public double this[int index]
		{
			get
			{
				if(index < 0)
				{
					throw new ArgumentOutOfRangeException("index", XLLaserSystem.Properties.Resources.ArgumentOutOfRange_NeedNonNegNum);
				}
				if(index >= RecordCount)
				{
					throw new ArgumentOutOfRangeException("index", XLLaserSystem.Properties.Resources.ArgumentOutOfRange_BiggerThanCollection);
				}
				if(PostTriggerCount < 1)
				{
					throw new InvalidOperationException();
				}

				// The logical index is mapped onto the ring only after it has wrapped.
				// Post-trigger indices are already physical.
				if(index < m_preTriggerCount && m_preTriggerCount >= m_preTriggerLength)
				{
					index += m_preTriggerIndex;
					if(index >= m_preTriggerLength)
					{
						index -= m_preTriggerLength;
					}
				}
				return m_buffer[index];
			}
		}

		public IEnumerable<double> Values
		{
			get
			{
				int index;
				int end;

				if(PostTriggerCount >= 1)
				{
					// Pre-trigger values are recorded first.
					index = 0;
					// end walks the ring from its oldest slot and wraps to 0 at the ring length.
					end = (m_preTriggerCount < m_preTriggerLength) ? 0 : m_preTriggerIndex;

					// Output the whole pre-trigger ring buffer.
					for( ; index < m_preTriggerCount; index++, end++)
					{
						if(end >= m_preTriggerLength)
						{
							end = 0;
						}
						yield return m_buffer[end];
					}

					// Output the remaining (post-trigger) values (if any).
					end = RecordCount;
					// Post-trigger samples sit physically right after the pre-trigger count, so
					// index carries straight on.
					for( ; index < end; index++)
					{
						yield return m_buffer[index];
					}
				}
			}
		}

		/// <summary>
		/// The pre trigger length defaults to zero.
		/// </summary>
		int m_preTriggerLength;

		/// <summary>
		/// The post trigger length (default one).
		/// </summary>
		int m_postTriggerLength;

		/// <summary>
		/// The number of pre trigger values that are captured so far.
		/// </summary>
		int m_preTriggerCount;

		/// <summary>
		/// The number of post trigger values that are captured so far.
		/// </summary>
		int m_postTriggerCount;

		/// <summary>
		/// The offset within the ring that indicates the first value captured.
		/// </summary>
		int m_preTriggerIndex;

		/// <summary>
		/// Countdown until the next kept sample. It is reloaded from m_sampleStepSize.
		/// </summary>
		int m_step;

		/// <summary>
		/// A step count to support step-sampled acquisition.
		/// </summary>
		int m_sampleStepSize;

		bool m_error;

		/// <summary>
		/// Ring slot of the latest NaN pre-trigger sample.
		/// </summary>
		int m_lastError;

		AcquisitionErrorKinds m_errorKinds;

		double[] m_buffer;
	}
}
