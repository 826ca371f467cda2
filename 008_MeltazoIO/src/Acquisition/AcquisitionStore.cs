/*
 * Records one acquisition in a single double array. The first PreTriggerLength slots form a ring
 * of the latest pre-trigger samples, and post-trigger samples are appended after them at index
 * RecordCount. Lengths and the downsampling factor set through properties only take effect when
 * Initialize copies them into working fields, so Initialize must run before any Add call. Read,
 * the indexer and Values unwind the ring, so output always runs oldest first. A requested
 * post-trigger length of -1 lets the post-trigger part grow by doubling the array.
 */
using System;
using System.Collections.Generic;


namespace Meltazo.IO.Acquisition {
	internal class AcquisitionStore {
		public AcquisitionStore() {
			m_requestedDownsamplingFactor = 1;
			m_requestedPostTriggerLength = DefaultPostTriggerLength;
		}

		/// <summary>
		/// Resetting m_step to zero makes the first GetNextSample call accept a sample. An existing
		/// array is reused if it is long enough. For example, pre 100 and post 1000 need 1100
		/// doubles, and a growable run starts with 4096 post-trigger slots.
		/// </summary>
		public void Initialize() {
			m_step = 0;
			m_preTriggerIndex = 0;
			m_preTriggerCount = 0;
			m_postTriggerCount = 0;
			m_error = false;
			m_errorKinds = AcquisitionErrorKinds.None;
			m_growthAllowed = m_requestedPostTriggerLength == -1;
			m_postTriggerLength = m_growthAllowed ? DefaultPostTriggerLength : m_requestedPostTriggerLength;
			m_preTriggerLength = m_requestedPreTriggerLength;
			m_downsamplingFactor = m_requestedDownsamplingFactor;

			int recordLength = m_preTriggerLength + m_postTriggerLength;

			if ((m_buffer == null) || (m_buffer.Length < recordLength)) {
				m_buffer = new double[recordLength];
			}
		}

		/// <summary>
		/// Copies up to count samples, in oldest-first record order, starting at waveformOffset. It
		/// returns how many were copied, which is 0 if the offset is past the recorded data. The
		/// counts are read once into locals so one consistent snapshot is used.
		/// </summary>
		public int Read(double[] buffer, int bufferOffset, int waveformOffset, int count) {
			if (buffer == null) {
				throw new ArgumentNullException("buffer");
			}

			if (bufferOffset < 0) {
				throw new ArgumentOutOfRangeException("bufferOffset");
			}

			if (waveformOffset < 0) {
				throw new ArgumentOutOfRangeException("waveformOffset");
			}

			if (count < 0) {
				throw new ArgumentOutOfRangeException("count");
			}

			if ((buffer.Length) < (bufferOffset + count)) {
				throw new ArgumentException("bufferOffset");
			}

			if (m_buffer == null) {
				return 0;
			}

			int postTriggerCount = m_postTriggerCount;
			int preTriggerCount = m_preTriggerCount;
			int recordCount = preTriggerCount + postTriggerCount;

			if (waveformOffset >= recordCount) {
				return 0;
			}

			count = count > recordCount ? recordCount : count;
			int totalCount = 0;

			// A read that starts in the pre-trigger part continues at post-trigger index 0 with
			// what is left. Example: with pre 10, post 20, offset 8 and count 5, it copies 2 pre
			// samples and then 3 post samples.
			if (waveformOffset < preTriggerCount) {
				totalCount = ReadPreTrigger(buffer, bufferOffset, waveformOffset, count);
				totalCount += ReadPostTrigger(buffer, bufferOffset + totalCount, 0, count - totalCount);
			} else {
				waveformOffset -= preTriggerCount;
				totalCount = ReadPostTrigger(buffer, bufferOffset, waveformOffset, count);
			}

			return totalCount;
		}

		/// <summary>
		/// Stores only the samples GetNextSample accepts. A NaN flags an error and remembers its
		/// slot. When that slot is later overwritten by a real value, the flag and error kinds are
		/// cleared, because the bad sample has left the ring.
		/// </summary>
		public void AddValueToPreTrigger(double value) {
			if (m_buffer == null) {
				throw new InvalidOperationException();
			}

			if (m_preTriggerLength <= 0) {
				return;
			}

			if (!GetNextSample()) {
				return;
			}

			if (Double.IsNaN(value)) {
				m_error = true;
				m_lastError = m_preTriggerIndex;
			} else if (m_error && (m_lastError == m_preTriggerIndex)) {
				m_error = false;
				m_errorKinds = AcquisitionErrorKinds.None;
			}

			m_buffer[m_preTriggerIndex] = value;
			++m_preTriggerIndex;

			if (m_preTriggerIndex >= m_preTriggerLength) {
				m_preTriggerIndex = 0;
			}

			// The count stops at the ring length, so once it is reached the ring is full and
			// m_preTriggerIndex points at the oldest sample.
			if (m_preTriggerCount < m_preTriggerLength) {
				++m_preTriggerCount;
			}
		}

		/// <summary>
		/// Unlike the pre-trigger path, a NaN here leaves the error flag set for the rest of the
		/// run. A record that reaches Int32.MaxValue - 1 samples stops with BufferTooLarge.
		/// </summary>
		public void AddValueToPostTrigger(double value) {
			if (m_buffer == null) {
				throw new InvalidOperationException();
			}

			if (!GetNextSample()) {
				return;
			}

			m_error |= Double.IsNaN(value);

			if (RecordCount >= Int32.MaxValue - 1) {
				m_error = true;
				m_errorKinds = AcquisitionErrorKinds.BufferTooLarge;
				return;
			}

			if ((m_growthAllowed) && (m_buffer.Length <= RecordCount)) {
				// Doubles the array when it is full. Once RecordCount passes about half of
				// Int32.MaxValue, the size jumps straight to Int32.MaxValue.
				double[] buffer = new double[RecordCount  > (Int32.MaxValue / 2) - 1 ? Int32.MaxValue : RecordCount * 2];
				Array.Copy(m_buffer, buffer, m_buffer.Length);
				m_buffer = buffer;
			}
			// With a fixed length, samples beyond PostTriggerLength are not stored.
			if (m_growthAllowed || (m_postTriggerCount < m_postTriggerLength)) {
				m_buffer[RecordCount] = value;
				++m_postTriggerCount;
			}
		}

		public void AddErrorKinds(AcquisitionErrorKinds errorKinds) {
			m_errorKinds |= errorKinds;
		}
		#region Access

		public bool BufferGrowthAllowed {
			get { return m_growthAllowed; }
		}

		/// <summary>
		/// Also true at once when the pre-trigger length is zero.
		/// </summary>
		public bool IsPreTriggerCaptured {
			get { return m_preTriggerLength == m_preTriggerCount; }
		}

		public int PreTriggerLength {
			get { return m_requestedPreTriggerLength; }

			set {
				if (value < 0) {
					throw new ArgumentOutOfRangeException("value");
				}

				m_requestedPreTriggerLength = value;
			}
		}

		/// <summary>
		/// The value -1 selects a growable post-trigger part, and zero is rejected.
		/// </summary>
		public int PostTriggerLength {
			get { return m_requestedPostTriggerLength; }

			set {
				if (value == 0) {
					throw new ArgumentOutOfRangeException("value");
				}

				m_requestedPostTriggerLength = value;
			}
		}

		public int RecordLength {
			get { return m_requestedPostTriggerLength == -1 ? -1 : (m_requestedPreTriggerLength + m_requestedPostTriggerLength); }
		}

		public int PreTriggerCount {
			get { return m_preTriggerCount; }
		}

		public int PostTriggerCount {
			get { return m_postTriggerCount; }
		}

		public int RecordCount {
			get {
				int postTriggerCount = m_postTriggerCount;
				int preTriggerCount = m_preTriggerCount;
				return preTriggerCount + postTriggerCount;
			}
		}

		public int DownsamplingFactor {
			get { return m_requestedDownsamplingFactor; }

			set {
				if (value <= 0) {
					throw new ArgumentOutOfRangeException("value");
				}

				m_requestedDownsamplingFactor = value;
			}
		}

		/// <summary>
		/// A growable run completes only at the Int32 size limit, so it otherwise needs an end
		/// trigger or a cancel.
		/// </summary>
		public bool IsAcquisitionComplete {
			get { return m_growthAllowed ? (RecordCount >= Int32.MaxValue - 1) : (m_postTriggerCount >= m_postTriggerLength); }
		}

		public bool Error {
			get { return m_error; }
		}

		/// <summary>
		/// An error with no specific kind recorded is reported as Unspecified.
		/// </summary>
		public AcquisitionErrorKinds ErrorKinds {
			get {
				AcquisitionErrorKinds errorKinds = m_errorKinds;

				if (Error && (errorKinds == AcquisitionErrorKinds.None)) {
					errorKinds = AcquisitionErrorKinds.Unspecified;
				}

				return errorKinds;
			}
		}

		/// <summary>
		/// Index 0 is the oldest pre-trigger sample. Once the ring is full, the oldest slot is
		/// m_preTriggerIndex, so the slot is found by adding it modulo the length. Example: with
		/// length 4 and next slot 1, index 0 maps to slot 1 and index 3 maps to slot 0.
		/// Post-trigger indices map directly.
		/// </summary>
		public double this[int index] {
			get {
				if (index < 0) {
					throw new ArgumentOutOfRangeException("index");
				}

				if (m_postTriggerCount < 1) {
					throw new InvalidOperationException();
				}

				if (index >= RecordCount) {
					throw new ArgumentOutOfRangeException("index");
				}

				int preTriggerCount = m_preTriggerCount;

				if ((index < preTriggerCount) && (preTriggerCount >= m_preTriggerLength)) {
					index += m_preTriggerIndex;

					if (index >= m_preTriggerLength) {
						index -= m_preTriggerLength;
					}
				}

				return m_buffer[index];
			}
		}

		/// <summary>
		/// After the pre-trigger loop, i equals preTriggerCount, which is exactly where the
		/// post-trigger samples begin in the array.
		/// </summary>
		public IEnumerable<double> Values {
			get {
				if (m_postTriggerCount < 1) {
					yield break;
				}

				int i;
				int preTriggerCount = m_preTriggerCount;
				int index = (preTriggerCount < m_preTriggerLength) ? 0 : m_preTriggerIndex;

				for (i = 0; i < preTriggerCount; ++i) {
					if (index >= m_preTriggerLength) {
						index = 0;
					}
					yield return m_buffer[index++];
				}

				for (int j = RecordCount; i < j; ++i) {
					yield return m_buffer[i];
				}
			}
		}
		#endregion

		#region Implementation
		/// <summary>
		/// Post-trigger sample k is stored at m_preTriggerCount + k.
		/// </summary>
		int ReadPostTrigger(double[] buffer, int bufferOffset, int waveformOffset, int count) {
			if (count <= 0) {
				return 0;
			}

			int totalCount = m_postTriggerCount - waveformOffset;

			if (totalCount == 0) {
				return 0;
			}

			count = count > totalCount ? totalCount : count;
			int sourceOffset = m_preTriggerCount + waveformOffset;
			Array.Copy(m_buffer, sourceOffset, buffer, bufferOffset, count);
			return count;
		}

		/// <summary>
		/// If the ring is not full, the samples sit in order from slot 0. Otherwise reading starts
		/// at the oldest slot and may wrap. Example: with length 4, next slot 1, offset 0 and count
		/// 4, it copies slots 1 to 3 and then slot 0.
		/// </summary>
		int ReadPreTrigger(double[] buffer, int bufferOffset, int waveformOffset, int count) {
			if (count <= 0) {
				return 0;
			}

			int totalCount = m_preTriggerCount;
			double[] internalBuffer = m_buffer;

			int preTriggerCount = totalCount - waveformOffset;

			if (preTriggerCount <= 0) {
				return 0;
			}

			if (count > preTriggerCount) {
				count = preTriggerCount;
			}

			int index = waveformOffset;

			if (totalCount < m_preTriggerLength) {
				Array.Copy(internalBuffer, index, buffer, bufferOffset, count);
			} else {
				int preTriggerIndex = m_preTriggerIndex;
				index += preTriggerIndex;

				if (index >= m_preTriggerLength) {
					index -= m_preTriggerLength;
				}

				// A start below the write position means the whole range lies between it and that
				// position, so one copy is enough.
				if (index < preTriggerIndex) {
					Array.Copy(internalBuffer, index, buffer, bufferOffset, count);
				} else {
					int subcount = m_preTriggerLength - index;

					if (subcount > count) {
						subcount = count;
					}

					Array.Copy(internalBuffer, index, buffer, bufferOffset, subcount);
					bufferOffset += subcount;
					int remainingCount = count - subcount;

					if (remainingCount > 0) {
						Array.Copy(internalBuffer, 0, buffer, bufferOffset, remainingCount);
					}
				}
			}

			return count;
		}

		/// <summary>
		/// Accepts every downsampling-factor-th call. With a factor of 3 after Initialize, the step
		/// goes 0 to -1 and the sample is accepted, then 3 to 2 and 2 to 1 are rejected, and 1 to 0
		/// is accepted. So samples 1, 4 and 7 are kept.
		/// </summary>
		bool GetNextSample() {
			--m_step;

			if (m_step > 0) {
				return false;
			}

			m_step = m_downsamplingFactor;
			return true;
		}
		#endregion

		const int DefaultPostTriggerLength = 4096;

		#region Data
		volatile int m_postTriggerCount;
		volatile int m_preTriggerCount;
		volatile int m_preTriggerIndex;
		volatile double[] m_buffer;
		volatile bool m_error;
		volatile AcquisitionErrorKinds m_errorKinds;
		int m_lastError;
		int m_postTriggerLength;
		int m_preTriggerLength;
		int m_downsamplingFactor;
		bool m_growthAllowed;
		int m_requestedPostTriggerLength;
		int m_requestedPreTriggerLength;
		int m_requestedDownsamplingFactor;
		int m_step;
		#endregion
	}
}
