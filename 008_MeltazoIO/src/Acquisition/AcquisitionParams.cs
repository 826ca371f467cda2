/*
 * Holds the settings for one acquisition: start and end triggers, sample counts before and after
 * the trigger, requested sampling rate and kind. It is a plain serializable container, and its
 * setters store any value without checking it.
 */
using System;

namespace Meltazo.IO.Acquisition
{
	[Serializable()]
	public class AcquisitionParams
	{
		#region Properties

		public TriggerParams StartTrigger
		{
			get
			{
				return this.m_startTrigger;
			}
			set
			{
				this.m_startTrigger = value;
			}
		}

		public TriggerParams EndTrigger
		{
			get
			{
				return this.m_endTrigger;
			}
			set
			{
				this.m_endTrigger = value;
			}
		}

		public int PostTriggerLength
		{
			get
			{
				return this.m_postTriggerLength;
			}
			set
			{
				this.m_postTriggerLength = value;
			}
		}

		public int PreTriggerLength
		{
			get
			{
				return this.m_preTriggerLength;
			}
			set
			{
				this.m_preTriggerLength = value;
			}
		}

		public double RequestedSamplingRate
		{
			get
			{
				return this.m_samplingRate;
			}
			set
			{
				this.m_samplingRate = value;
			}
		}

		public AcquisitionKind AcquisitionKind
		{
			get
			{
				return this.m_acquisitionKind;
			}
			set
			{
				this.m_acquisitionKind = value;
			}
		}
		#endregion

		#region Variables

		/// <summary>
		/// Both triggers default to null until they are assigned.
		/// </summary>
		TriggerParams m_startTrigger;
		TriggerParams m_endTrigger;
		/// <summary>
		/// Starts at -1, unlike the other numeric fields, which default to zero.
		/// </summary>
		int m_postTriggerLength = -1;
		int m_preTriggerLength;
		double m_samplingRate;
		AcquisitionKind m_acquisitionKind;

		#endregion
	}
}
