/*
 * Serializable description of one trigger, meaning which signal it watches, how it tests it, its
 * level and its target, which TriggerFactory turns into an ITrigger. Its setters do no checking.
 */
using System;

namespace Meltazo.IO.Acquisition
{
	[Serializable()]
	public class TriggerParams
	{
		#region Properties
		public TriggerSource Source
		{
			get
			{
				return this.m_source;
			}
			set
			{
				this.m_source = value;
			}
		}

		public double Level
		{
			get
			{
				return this.m_level;
			}
			set
			{
				this.m_level = value;
			}
		}

		public double Target
		{
			get
			{
				return this.m_target;
			}
			set
			{
				this.m_target = value;
			}
		}

		public TriggerKind Kind
		{
			get
			{
				return this.m_kind;
			}
			set
			{
				this.m_kind = value;
			}
		}


		/// <summary>
		/// Produces text such as "Source: Value : Kind : EdgeRising : Level : 1.5 : Target : 0",
		/// with numbers formatted in the current culture.
		/// </summary>
		public override string ToString()
		{
			return "Source: " + this.m_source.ToString() + " : Kind : " + m_kind.ToString() + " : Level : " + m_level.ToString() + " : Target : " + m_target.ToString();
		}
		#endregion

		#region Variables
		TriggerSource m_source;
		double m_level;
		double m_target;
		TriggerKind m_kind;
		#endregion
	}
}
